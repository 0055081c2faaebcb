/*
 * Names the kinds of activity events the device app records, from no activity since start to
 * messages.
 */
namespace belnetor.Mde.Activity.Domain
{
    public enum MdeActivityEventType
    {
        noActivitySinceStart,
        
        sollBelegList,
        sollBeleg,
        sollPosition,
        selectSollPositionMenge,
        
        initWaage,

        sollBelegDone,
        sollBelegDelete,
        sollBelegPositionDelete,
        
        message
    }
}
