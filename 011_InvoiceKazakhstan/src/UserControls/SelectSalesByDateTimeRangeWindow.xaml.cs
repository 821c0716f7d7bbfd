using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SelectSalesByDateTimeRangeWindow.xaml
    /// </summary>
    public partial class SelectSalesByDateTimeRangeWindow : Window
    {
        public SelectSalesByDateTimeRangeWindow()
        {
            InitializeComponent();
            DataContext = new SelectSalesByDateTimeRangeViewModel();
        }

        private void okBtn_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        /// <summary>
        /// A tab's selectedItems follows the rows selected in its grid, so RemoveSale removes
        /// what the user picked.
        /// </summary>
        private void SalesGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var content = ((FrameworkElement)sender).DataContext as SelectSalesByDateTimeRangeViewModel.ContentModel;
            if (content == null)
                return;
            foreach (MyOperationInfo item in e.RemovedItems)
                content.selectedItems.Remove(item);
            foreach (MyOperationInfo item in e.AddedItems)
                content.selectedItems.Add(item);
        }
    }
}
