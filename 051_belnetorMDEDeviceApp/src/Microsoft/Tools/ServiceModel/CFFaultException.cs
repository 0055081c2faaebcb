using System.Windows.Forms;

namespace Microsoft.Tools.ServiceModel
{
  /// <summary>
  /// Class exposing a single property which sets the fault message for a CFFaultException
  /// </summary>
  public class CFFaultException : System.ServiceModel.CommunicationException
  {
    private string _faultMessage;

    /// <summary>
    /// Only the message is stored. The base exception keeps its default message, so callers must
    /// read FaultMessage.
    /// </summary>
    public CFFaultException(string faultMessage)
    {
      _faultMessage = faultMessage;
    }

    public string FaultMessage
    {
      get
      {
        return _faultMessage;
      }
    }
  }
}
