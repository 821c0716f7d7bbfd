using TelbebexUtilityCenter.Managers;

namespace SelnoLor.Helper
{
    /// <summary>The manager's log: its lines go to the Utility Center's log.</summary>
    public static class LogHelper
    {
        public static void WriteLog(string message)
        {
            Logger.RegisterMessage("SelnoLor", message);
        }
    }
}
