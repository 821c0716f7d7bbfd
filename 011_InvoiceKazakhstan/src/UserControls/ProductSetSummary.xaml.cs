using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// The currency and totals of the invoice's product set, from the window's view model.
    /// </summary>
    public partial class ProductSetSummary : UserControl
    {
        public ProductSetSummary()
        {
            InitializeComponent();
        }
    }
}
