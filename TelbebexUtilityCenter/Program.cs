using System;
using System.Windows.Forms;

namespace TelbebexUtilityCenter
{
    internal static class Program
    {
        /// <summary>
        /// Loads the configured servers from the plug-ins beside the program, opens the main window
        /// and, once it shows, starts the servers set to start with the program.
        /// </summary>
        [STAThread]
        public static void Main()
        {
            Application.EnableVisualStyles();
            ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
            var form = new MainForm();
            form.Shown += (sender, e) => ServerHost.StartAutoStartServers();
            Application.Run(form);
        }
    }
}
