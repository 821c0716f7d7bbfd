using System.Collections.ObjectModel;
using System.Windows;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.TaxpayerStoreWebService;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for StoresManagerWindow.xaml
    /// </summary>
    public partial class StoresManagerWindow : Window
    {
        /// <summary>
        /// Lists the taxpayer's virtual-warehouse stores, each with its goods (getAllStores fills
        /// them), so a store's balances can be opened.
        /// </summary>
        public StoresManagerWindow(TaxpayerStore[] stores)
        {
            InitializeComponent();
            var storesWithProducts = new ObservableCollection<TaxpayerStore>();
            if (stores != null)
                SessionDataManagerFacade.getAllStores(stores, storesWithProducts);
            storesGrid.ItemsSource = storesWithProducts;
        }

        private void balancesBtn_Click(object sender, RoutedEventArgs e)
        {
            var store = storesGrid.SelectedItem as TaxpayerStore;
            if (store != null)
            {
                var window = new SelectBalanceWindow(store);
                window.Loaded += SessionDataManagerFacade.OnWindowLoaded;
                window.ShowDialog();
            }
        }
    }
}
