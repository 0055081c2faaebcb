/*
 * Declares a public class with only an empty parameterless constructor and no state.
 */
using System.IO.Ports;
using System.Net.Sockets;

namespace UHFdevices
{
    public class PulsarMR
    {
        public PulsarMR()
        {

        }
    }
}
