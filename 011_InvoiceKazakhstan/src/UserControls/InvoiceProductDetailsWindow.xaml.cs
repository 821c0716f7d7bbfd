using System.Windows;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for InvoiceProductDetailsWindow.xaml
    /// </summary>
    public partial class InvoiceProductDetailsWindow : Window
    {
        /// <summary>
        /// The product is edited on a copy; Confirm copies it back and closes with true.
        /// </summary>
        public InvoiceProductDetailsWindow(WhProduct product, bool isEditable)
        {
            InitializeComponent();
            DataContext = new InvoiceProductDetailsViewModel(product, isEditable);
        }
    }
}
