/*
 * Dialog that fills tbReason with the given text and, once Accept sets DialogResult to true, lets
 * the caller read the edited text back.
 */
using System.Windows;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for ReasonWindow.xaml
    /// </summary>
    public partial class ReasonWindow : Window
    {
        public ReasonWindow(string str)
        {
            InitializeComponent();
            reason = str;
        }

        private void Accept_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        public string reason
        {
            // Reads the text box live, so the value includes the user's edits.
            get { return tbReason.Text; }
            set { tbReason.Text = value; }
        }
    }
}
