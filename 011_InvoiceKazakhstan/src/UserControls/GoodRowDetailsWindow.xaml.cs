/*
 * Opens a window showing one GoodRow and binds its XAML to a GoodRowDetailsViewModel built from
 * that row.
 */
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;
using System.Windows;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for GoodRowDetailsWindow.xaml
    /// </summary>
    public partial class GoodRowDetailsWindow : Window
    {
        public GoodRowDetailsWindow(GoodRow prod)
        {
            InitializeComponent();

            // The view reads the row only through this view model set as DataContext.
            var model = new GoodRowDetailsViewModel(prod);
            DataContext = model;
        }
    }
}
