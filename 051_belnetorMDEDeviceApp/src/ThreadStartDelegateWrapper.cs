/*
 * Declares an internal class with no members, holding no state or behaviour.
 */
namespace belnetor.MDE.Device.App
{
    class ThreadStartDelegateWrapper
    {
    }
}
