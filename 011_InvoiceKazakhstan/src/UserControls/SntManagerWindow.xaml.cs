using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SntManagerWindow.xaml
    /// </summary>
    public partial class SntManagerWindow : Window
    {
        /// <summary>
        /// Shows the SNT of the given view model, which sends it.
        /// </summary>
        public SntManagerWindow(SntViewModel vm)
        {
            InitializeComponent();
            DataContext = vm;
        }
    }
}
