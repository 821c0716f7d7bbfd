/*
 * Shows a window bound to a UFormManagerViewModel that the caller creates, so the caller and the
 * window share one view model instance.
 */
using System.Windows;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for UFormManagerWindow.xaml
    /// </summary>
    public partial class UFormManagerWindow : Window
    {
        public UFormManagerWindow(UFormManagerViewModel vm)
        {
            InitializeComponent();
            DataContext = vm;
        }
    }
}
