using System.Windows;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for InvoiceProductV2DetailsWindow.xaml
    /// </summary>
    public partial class InvoiceProductV2DetailsWindow : Window
    {
        /// <summary>
        /// The line is edited on a copy; Confirm copies it back and closes with true.
        /// </summary>
        public InvoiceProductV2DetailsWindow(ProductV2 product, bool isEditable)
        {
            InitializeComponent();
            DataContext = new InvoiceProductV2DetailsViewModel(product, isEditable);
        }
    }
}
