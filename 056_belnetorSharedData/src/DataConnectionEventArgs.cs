/*
 * Carries the connection added, replaced, removed or made global to ConnectionsManager's handlers.
 */
using System;

namespace belnetor.Shared.Data
{
    public class DataConnectionEventArgs : EventArgs
    {
        public DataConnectionEventArgs(DataConnection dataConnection)
        {
            DataConnection = dataConnection;
        }

        public DataConnection DataConnection { get; private set; }
    }
}
