using System;
using System.Windows.Forms.Integration;
using System.Windows.Threading;
using SelnoLor.Properties;
using SelnoLor.Views;
using TelbebexUtilityCenter;

namespace SelnoLor
{
    /// <summary>
    /// The Ozon postings manager as a server of the Utility Center: its start opens the manager's
    /// window on the warehouse and on the Ozon seller account of its settings (HTTPAddress: the
    /// Seller API's address, UserLogin: Client-Id, UserPassword: Api-Key); closing it stops the server.
    /// </summary>
    public class PostingManagerServer : DeviceServer
    {
        private readonly Dispatcher dispatcher = Dispatcher.CurrentDispatcher;
        // The window is held by its Close alone: a field of a window type would keep the server's
        // type from loading where WPF is missing, and with it the other servers of the program.
        private Action closeWindow;

        public PostingManagerServer()
        {
            _AutoStart = _Started = _HTTPAddress = _UserLogin = _UserPassword = true;
            HTTPAddress = Settings.OzonApiUrl;
        }

        public override void StartWorking()
        {
            GlobalData.WHProInit(false);
            // The warehouse's own settings from its database, such as whether it keeps lots.
            GlobalData.WHPro.config.Load(GlobalData.WHPro.dbApp);
            Settings.OzonApiUrl = HTTPAddress;
            Settings.ClientId = UserLogin;
            Settings.ApiKey = UserPassword;
            dispatcher.Invoke(ShowWindow);
            Started = true;
        }

        public override void StopWorking()
        {
            dispatcher.Invoke(() => closeWindow?.Invoke());
            Started = false;
        }

        private void ShowWindow()
        {
            var window = new PostingManagerWindow();
            ElementHost.EnableModelessKeyboardInterop(window);
            window.Closed += (sender, e) => Started = false;
            closeWindow = window.Close;
            window.Show();
        }

        public override string ToString() => "Ozon Posting Manager";
    }
}
