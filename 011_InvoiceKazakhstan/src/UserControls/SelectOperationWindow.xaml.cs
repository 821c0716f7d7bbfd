using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SelectOperationWindow.xaml
    /// </summary>
    public partial class SelectOperationWindow : Window
    {
        /// <summary>
        /// Lists the warehouse operations of the given type; the chosen one goes to the session
        /// facade through the view model's Confirm.
        /// </summary>
        public SelectOperationWindow(int operType)
        {
            InitializeComponent();
            DataContext = new SelectOperationViewModel(operType);
        }
    }
}
