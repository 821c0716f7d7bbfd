using System.Windows;
using InvoiceKazakhstan.Facades;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for GsvsCodesManagerWindow.xaml
    /// </summary>
    public partial class GsvsCodesManagerWindow : Window
    {
        public GsvsCodesManagerWindow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The code ("KPVED-TNVED/...") and its name go to the session facade, where the product
        /// card reads them once the dialog returns true.
        /// </summary>
        private void okBtn_Click(object sender, RoutedEventArgs e)
        {
            SessionDataManagerFacade.SetGsvsCode(tbGsvsCode.Text);
            SessionDataManagerFacade.SetTnvedName(tbTnvedName.Text);
            DialogResult = true;
        }
    }
}
