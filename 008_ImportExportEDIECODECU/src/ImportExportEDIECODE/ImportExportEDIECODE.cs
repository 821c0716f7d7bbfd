using System.Reflection;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;

namespace ImportExportEDIECODE
{
    /// <summary>
    /// The base of the EDI ECOD exchange servers. What they use of it is a device server that
    /// the Utility Center lists, starts and stops; the exchange with ECOD itself is in none of the
    /// files, so starting sets the server running and nothing more.
    /// </summary>
    public class ImportExportEDIECODE : DeviceServer
    {
        public ImportExportEDIECODE()
        {
            _ServerId = true;
            _ServerName = true;
            _ServerType = true;
            _AutoStart = true;
            _Enabled = true;
            _Started = true;
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        public override void StartWorking()
        {
            if (Started) return;
            Started = true;
            ServerActiveState = ServerActiveState.Running;
            Logger.RegisterMessage(this, "Started");
        }

        public override void StopWorking()
        {
            if (!Started) return;
            Started = false;
            ServerActiveState = ServerActiveState.Stopped;
            Logger.RegisterMessage(this, "Stopped");
        }
    }
}
