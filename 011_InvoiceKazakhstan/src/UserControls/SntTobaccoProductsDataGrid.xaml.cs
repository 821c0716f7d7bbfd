/*
 * User control whose code only loads its XAML layout; any data it shows comes from bindings
 * outside this code.
 */
using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SntTobaccoProductsDataGrid.xaml
    /// </summary>
    public partial class SntTobaccoProductsDataGrid : UserControl
    {
        public SntTobaccoProductsDataGrid()
        {
            InitializeComponent();
        }
    }
}
