using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.Basic;

namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// A job of a company: Prepare (no database work), then Execute; progress goes to Message.
    /// </summary>
    public abstract class PrepareExecuteProcessBase
    {
        protected PrepareExecuteProcessBase(Mandant man)
        {
            Mandant = man;
            Message = new Message();
        }

        public Mandant Mandant { get; }
        public Message Message { get; set; }

        public abstract void Prepare();
        public abstract void Execute();
    }
}
