using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// The invoice's number, dates, type and delivery document, from the window's view model.
    /// </summary>
    public partial class InvoiceSummary : UserControl
    {
        public InvoiceSummary()
        {
            InitializeComponent();
        }
    }
}
