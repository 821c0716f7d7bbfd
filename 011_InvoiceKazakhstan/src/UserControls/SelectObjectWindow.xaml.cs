using System.Windows;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SelectObjectWindow.xaml
    /// </summary>
    public partial class SelectObjectWindow : Window
    {
        /// <summary>
        /// The caller reads the chosen object from the view model after the dialog returns true.
        /// </summary>
        public SelectObjectWindow()
        {
            InitializeComponent();
            DataContext = new SelectObjectViewModel();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
    }
}
