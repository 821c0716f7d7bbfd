/*
 * User control whose code only loads its XAML layout and assigns no DataContext of its own.
 */
using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SntTaxInfoDataGrid.xaml
    /// </summary>
    public partial class SntTaxInfoDataGrid : UserControl
    {
        public SntTaxInfoDataGrid()
        {
            InitializeComponent();
        }
    }
}
