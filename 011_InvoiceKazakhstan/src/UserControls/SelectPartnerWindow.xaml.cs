/*
 * Window bound to a new SelectPartnerViewModel; its click handler sets DialogResult to true, which
 * closes a window opened with ShowDialog and makes ShowDialog return true.
 */
using InvoiceKazakhstan.Models;
using System.Windows;
using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SelectPartnerWindow.xaml
    /// </summary>
    public partial class SelectPartnerWindow : Window
    {
        public SelectPartnerWindow()
        {
            InitializeComponent();
            DataContext = new SelectPartnerViewModel();
        }
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
    }
}
