/*
 * Shows a ProductV2 through ProductDetailsViewModel, read-only unless the caller passes IsEditable
 * true. Alt+E flips editability while the window is open, and on load the origin code box gets
 * focus with its text selected.
 */
using System.Windows;
using System.Windows.Input;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для ProductDetailsWindow.xaml
    /// </summary>
    public partial class ProductDetailsWindow : Window
    {
        public ProductDetailsWindow(ProductV2 prod, bool IsEditable = false)
        {
            this.InitializeComponent();

            var model = new ProductDetailsViewModel(prod);
            // The view model holds the inverse flag, so the default false yields a read-only view.
            model.IsNotEditable = !IsEditable;
            this.DataContext = model;
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            // Alt is tested as a bit in the Modifiers flags, so Ctrl+Alt+E or Shift+Alt+E toggle
            // too.
            if((Keyboard.Modifiers & ModifierKeys.Alt) == ModifierKeys.Alt && Keyboard.IsKeyDown(Key.E))
            {
                (this.DataContext as ProductDetailsViewModel).IsNotEditable = 
                    !(this.DataContext as ProductDetailsViewModel).IsNotEditable;
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            truOriginCodeBox.Focus();
            truOriginCodeBox.SelectAll();
        }
    }
}
