/*
 * Lets the user pick an uninvoiced sale for an invoice through a view model built from that
 * invoice and the criteria. On confirmation, a non-adapted list closes only if the session facade
 * adapts the sale from the invoice. An adapted list closes at once without changing the invoice.
 */
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using System.Windows;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SelectUninvoicedSaleWindow.xaml
    /// </summary>
    public partial class SelectUninvoicedSaleWindow : Window
    {
        public SelectUninvoicedSaleWindow(MyInvoiceInfo selectedInvoice, Criteria criteria)
        {
            InitializeComponent();
            DataContext = new SelectUninvoicedSaleViewModel(selectedInvoice, criteria);
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            var viewModel = (SelectUninvoicedSaleViewModel)DataContext;

            // The unbraced else below pairs with this outer if, not the inner one.
            if (!viewModel.IsAdaptedList)
                if (SessionDataManagerFacade.AdaptSaleFromInvoice(viewModel.SelectedInvoice, viewModel.SelectedItem))
                {

                    DialogResult = true;
                }
                else
                {
                    return;
                }
            else
            {
                DialogResult = true;
            }
        }
    }
}
