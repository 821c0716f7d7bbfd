/*
 * Builds the main window in code and keeps it in step with ServerHost: its server types fill the
 * drop-down, and its servers fill the list. The selected server is shown in the property grid
 * through a ServerSettingsView, and every edit is saved through ServerHost.Save before the view is
 * rebuilt. A one-second timer refreshes each server's caption and the status line, and Logger
 * messages are appended to the log box. Closing the form stops every server that is still started.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.PropertyGridExt;

namespace TelbebexUtilityCenter
{
    /// <summary>
    /// The main window: the configured servers with their state, the selected server's settings,
    /// adding a server of any type found, starting and stopping it, and the log.
    /// </summary>
    public class MainForm : Form
    {
        private readonly ListBox servers = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false, FormattingEnabled = true };
        private readonly ComboBox types = new ComboBox { Dock = DockStyle.Fill, DropDownStyle = ComboBoxStyle.DropDownList, FormattingEnabled = true };
        private readonly PropertyGrid settings = new PropertyGrid { Dock = DockStyle.Fill, PropertySort = PropertySort.Categorized };
        private readonly TextBox log = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };
        private readonly Label status = new Label { Dock = DockStyle.Bottom, Height = 40 };
        /// <summary>
        /// This is the Windows Forms timer, so Tick runs on the UI thread and may touch the
        /// controls directly.
        /// </summary>
        private readonly Timer refresh = new Timer { Interval = 1000 };

        public MainForm()
        {
            Text = "Telbebex Utility Center";
            Width = 1000;
            Height = 700;

            var add = new Button { Text = "Add", Dock = DockStyle.Right };
            var start = new Button { Text = "Start", Dock = DockStyle.Left };
            var stop = new Button { Text = "Stop", Dock = DockStyle.Left };
            var addPanel = new Panel { Dock = DockStyle.Top, Height = 28 };
            addPanel.Controls.Add(types);
            addPanel.Controls.Add(add);
            var runPanel = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            runPanel.Controls.Add(stop);
            runPanel.Controls.Add(start);

            var left = new SplitContainer { Dock = DockStyle.Fill };
            left.Panel1.Controls.Add(servers);
            left.Panel1.Controls.Add(addPanel);
            left.Panel1.Controls.Add(runPanel);
            left.Panel2.Controls.Add(settings);
            left.Panel2.Controls.Add(status);
            var main = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal, SplitterDistance = 450 };
            main.Panel1.Controls.Add(left);
            main.Panel2.Controls.Add(log);
            Controls.Add(main);

            types.Items.AddRange(ServerHost.ServerTypes.ToArray());
            // The combo holds Type objects, and this handler only changes the text shown, so
            // SelectedItem can still be cast back to Type when Add is clicked.
            types.Format += (s, e) => e.Value = ((Type)e.ListItem).FullName;
            if (types.Items.Count > 0) types.SelectedIndex = 0;
            // The caption is built anew each time the list formats an item, from Started and
            // ServerActiveState; it changes only when the item is formatted again.
            servers.Format += (s, e) => { var server = (DeviceServer)e.ListItem; e.Value = server.ServerName + " (" + (server.Started ? "started" : "stopped") + ", " + server.ServerActiveState + ")"; };
            servers.Items.AddRange(ServerHost.Servers.ToArray());

            add.Click += (s, e) =>
            {
                if (types.SelectedItem == null) return;
                // Items.Add returns the new index, and selecting it raises SelectedIndexChanged,
                // so the new server's settings appear in the grid at once.
                servers.SelectedIndex = servers.Items.Add(ServerHost.AddServer((Type)types.SelectedItem));
            };
            start.Click += (s, e) => { if (Selected != null) ServerHost.Start(Selected); };
            stop.Click += (s, e) => { if (Selected != null) ServerHost.Stop(Selected); };
            servers.SelectedIndexChanged += (s, e) => ShowSettings();
            settings.PropertyValueChanged += (s, e) =>
            {
                // The edit is saved first; the view is then rebuilt, because a stopped server is
                // initialized again and may show other lists or attributes.
                ServerHost.Save(Selected);
                ShowSettings();
            };
            Logger.MessageRegistered += AppendLog;
            refresh.Tick += (s, e) =>
            {
                // Putting each item back into its own slot makes the list box format it again, so
                // a state change shows within a second without rebuilding the list or losing the
                // selection.
                for (int i = 0; i < servers.Items.Count; i++) servers.Items[i] = servers.Items[i];
                status.Text = Selected?.ServerMessage ?? "";
            };
            refresh.Start();
        }

        private DeviceServer Selected => servers.SelectedItem as DeviceServer;

        /// <summary>
        /// Shows the selected server's settings. A stopped server registers its lists and grid
        /// attributes again first (Initialize), as its settings may change what it shows.
        /// </summary>
        private void ShowSettings()
        {
            DeviceServer server = Selected;
            if (server != null && !server.Started) server.Initialize();
            settings.SelectedObject = server == null ? null : new ServerSettingsView(server);
        }

        private void AppendLog(string line)
        {
            // BeginInvoke needs a window handle, so messages that arrive before the handle exists
            // are dropped; afterwards each append is queued to the UI thread.
            if (!IsHandleCreated) return;
            BeginInvoke(new Action(() => log.AppendText(line + Environment.NewLine)));
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // The form unsubscribes first, so messages logged while the servers stop no longer
            // reach this closing form.
            Logger.MessageRegistered -= AppendLog;
            foreach (DeviceServer server in ServerHost.Servers.Where(s => s.Started))
                ServerHost.Stop(server);
            base.OnFormClosed(e);
        }
    }
}
