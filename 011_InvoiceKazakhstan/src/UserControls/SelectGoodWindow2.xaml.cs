using System.Windows;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for SelectGoodWindow2.xaml
    /// </summary>
    public partial class SelectGoodWindow2 : Window
    {
        /// <summary>
        /// The view model reads the chosen group from tvGoods and closes the window on Confirm.
        /// </summary>
        public SelectGoodWindow2()
        {
            InitializeComponent();
            DataContext = new SelectGoodViewModel2();
        }
    }
}
