/*
 * Window whose code only loads its XAML and binds it to a new SelectGoodViewModel.
 */
using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SelectGoodWindow.xaml
    /// </summary>
    public partial class SelectGoodWindow : Window
    {
        public SelectGoodWindow()
        {
            InitializeComponent();
            DataContext = new SelectGoodViewModel();
        }

        /// <summary>
        /// A call with no arguments resolves to the parameterless constructor, because C# prefers
        /// the overload that needs no omitted optional parameters.
        /// </summary>
        public SelectGoodWindow(bool selectMode = false)
        {
            InitializeComponent();
            DataContext = new SelectGoodViewModel(selectMode);
        }
    }
}
