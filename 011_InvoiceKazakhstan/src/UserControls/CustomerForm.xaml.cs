using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// The invoice's customer, from the window's view model.
    /// </summary>
    public partial class CustomerForm : UserControl
    {
        public CustomerForm()
        {
            InitializeComponent();
        }
    }
}
