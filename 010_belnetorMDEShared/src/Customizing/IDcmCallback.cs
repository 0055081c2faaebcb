/*
 * Listener types implement this and need a public parameterless constructor, because DcmManager
 * calls Entry on a new instance.
 */
namespace belnetor.MDE.Shared.Customizing
{
    public interface IDcmCallback
    {
        void Entry( IDcmContext context );
    }
}
