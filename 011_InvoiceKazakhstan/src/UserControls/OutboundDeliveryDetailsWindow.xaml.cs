/*
 * Dialog that wraps an invoice in OutboundDeliveryDetailsViewModel as its data context and reports
 * through DialogResult whether the user confirmed with OK or Cancel.
 */
using System.Windows;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.Models.ViewModels;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для OutboundDeliveryDetailsWindow.xaml
    /// </summary>
    public partial class OutboundDeliveryDetailsWindow : Window
    {
        public OutboundDeliveryDetailsWindow(InvoiceV2 invoice)
        {
            this.InitializeComponent();

            var model = new OutboundDeliveryDetailsViewModel(invoice);
            this.DataContext = model;
        }

        /// <summary>
        /// Setting DialogResult closes a window shown with ShowDialog, which then returns this
        /// value.
        /// </summary>
        private void okBtn_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
        private void cancelBtn_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
        }
    }
}
