using System;
using System.IO;
using Telbebex.Common;

namespace TelbebexUtilityCenter.Managers
{
    /// <summary>
    /// The program's log: every message of a server, with its time and the server's name, goes to
    /// UtilityCenter.log in the application data folder and to the main window.
    /// </summary>
    public static class Logger
    {
        private static readonly object fileLock = new object();

        /// <summary>Raised with each line written, for the main window.</summary>
        public static event Action<string> MessageRegistered;

        public static string LogFileName { get; } = Path.Combine(CommonModule.GetApplicationDataPath(), "UtilityCenter.log");

        public static void RegisterMessage(object sender, string message)
        {
            DeviceServer server = sender as DeviceServer;
            string source = server != null ? server.ServerName : Convert.ToString(sender);
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " [" + source + "] " + message;
            lock (fileLock)
                File.AppendAllText(LogFileName, line + Environment.NewLine);
            MessageRegistered?.Invoke(line);
        }

        public static void RegisterMessage(object sender, MessageType type, string message)
        {
            RegisterMessage(sender, type + ": " + message);
        }

        /// <summary>A message that the server marks as important; it is logged as any other.</summary>
        public static void RegisterMessage(object sender, string message, bool important)
        {
            RegisterMessage(sender, message);
        }

        public static void RegisterMessage(object sender, Exception exception)
        {
            RegisterMessage(sender, exception.ToString());
        }
    }
}
