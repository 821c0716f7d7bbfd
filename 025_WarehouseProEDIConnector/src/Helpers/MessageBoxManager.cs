using System.Windows.Forms;

namespace WarehouseProEDIConnector
{
    /// <summary>
    /// Gives the Yes and No buttons of the message boxes shown while it is registered the captions
    /// set here: a timer on the UI thread renames the buttons of each open message box.
    /// </summary>
    public static class MessageBoxManager
    {
        public static string Yes = "&Yes";
        public static string No = "&No";
        private static Timer timer;

        public static void Register()
        {
            Unregister();
            timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                foreach (Form form in Application.OpenForms)
                    if (form.GetType().DeclaringType == typeof(MessageBox))
                        foreach (Control control in form.Controls)
                            if (control is Button button && button.DialogResult == DialogResult.Yes)
                                button.Text = Yes;
                            else if (control is Button noButton && noButton.DialogResult == DialogResult.No)
                                noButton.Text = No;
            };
            timer.Start();
        }

        public static void Unregister()
        {
            if (timer == null)
                return;
            timer.Dispose();
            timer = null;
        }
    }
}
