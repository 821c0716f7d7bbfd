/*
 * Shows a window for picking a balance from a taxpayer store. The store's products are copied into
 * a new ObservableCollection, which becomes the source of the SelectBalanceViewModel used as the
 * window's DataContext.
 */
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.TaxpayerStoreWebService;
using Operations;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SelectBalanceWindow.xaml
    /// </summary>
    public partial class SelectBalanceWindow : Window
    {
        public SelectBalanceWindow(TaxpayerStore selectedStore)
        {
            if (true)
            {
                InitializeComponent();
                // The view model gets a separate collection, so adding to or removing from it
                // leaves the store's products list unchanged.
                var sorceList = new ObservableCollection<BalanceExtended>();
                selectedStore.products.ForEach((p) =>
                {
                    // Items are added in the store's list order.
                    sorceList.Add(p);
                });
                DataContext = new SelectBalanceViewModel(sorceList);
            }
        }

    }
}
