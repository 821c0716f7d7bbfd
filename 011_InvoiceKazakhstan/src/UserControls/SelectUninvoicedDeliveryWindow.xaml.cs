/*
 * Lets the user pick an uninvoiced delivery for an invoice through a view model built from that
 * invoice and the criteria. On confirmation, a non-adapted list asks the session facade to adapt
 * the delivery from the invoice and closes only if that returns true. An adapted list instead
 * copies the chosen item's turnover number onto the invoice and reloads its purchase object.
 */
using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Facades;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SelectUninvoicedDeliveryWindow.xaml
    /// </summary>
    public partial class SelectUninvoicedDeliveryWindow : Window
    {
        public SelectUninvoicedDeliveryWindow(MyInvoiceInfo selectedInvoice, Criteria criteria)
        {
            InitializeComponent();
            DataContext = new SelectUninvoicedDeliveryViewModel(selectedInvoice, criteria);
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            var viewModel = (SelectUninvoicedDeliveryViewModel)DataContext;

            if (!viewModel.IsAdaptedList)
            {
                if (SessionDataManagerFacade.AdaptDeliveryFromInvoice(viewModel.SelectedInvoice, viewModel.SelectedItem))
                {
                    DialogResult = true;
                }
                else
                {
                    // A failed adaptation leaves the window open with no dialog result set.
                    return;
                }
            }
            else
            {
                viewModel.SelectedInvoice.invoice.num = viewModel.SelectedItem.turnoverNum;
                viewModel.SelectedInvoice.turnoverNum = viewModel.SelectedItem.turnoverNum;
                // Must run after turnoverNum is assigned, because the lookup uses that number.
                viewModel.SelectedInvoice.myObject = SessionDataManagerFacade.GetObjectFromPurchase(viewModel.SelectedInvoice.turnoverNum, 1);

                DialogResult = true;
            }
        }
    }
}
