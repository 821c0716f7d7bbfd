using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for InvoiceManagerWindow.xaml
    /// </summary>
    public partial class InvoiceManagerWindow : Window
    {
        /// <summary>
        /// Shows the invoice of the given view model, which sends, revokes, accepts or posts it.
        /// </summary>
        public InvoiceManagerWindow(InvoiceViewModel2 vm)
        {
            InitializeComponent();
            DataContext = vm;
        }
    }
}
