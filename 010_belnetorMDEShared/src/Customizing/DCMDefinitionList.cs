/*
 * Identifies the listener list that a context is dispatched to by DcmManager.
 */
namespace belnetor.MDE.Shared.Customizing
{
    public enum DCMDefinitionList
    {
        SollBelegLoad,
        NONE,
        Belege_Sperren_SollBeleg,
    }
}
