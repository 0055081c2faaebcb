/*
 * Holds a message channel and an error state; the class has no behaviour of its own.
 */
using Sagede.OfficeLine.Wawi.Basic;


namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    public class EtikettenJob
    {
        public Message  Message { get; set; }

        public Sagede.OfficeLine.Shared.ApplicationStateInfo Errors { get; set; }

        public EtikettenJob()
        {
        }
    }
}
