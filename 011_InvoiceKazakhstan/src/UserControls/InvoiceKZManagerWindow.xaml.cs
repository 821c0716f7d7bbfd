using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for InvoiceKZManagerWindow.xaml
    /// </summary>
    public partial class InvoiceKZManagerWindow : Window
    {
        /// <summary>
        /// The server opens this window once the session has started; its view model holds the
        /// lists and the commands of every job.
        /// </summary>
        public InvoiceKZManagerWindow()
        {
            InitializeComponent();
            DataContext = new InvoiceKZManagerViewModel();
        }
    }
}
