using System;
using TelbebexUtilityCenter;

namespace WarehouseProCRPTConnector.Events
{
    /// <summary>The listener's new state.</summary>
    public class StatusChangedEventArgs : EventArgs
    {
        public StatusChangedEventArgs(ServerActiveState state)
        {
            State = state;
        }

        public ServerActiveState State { get; }
    }
}
