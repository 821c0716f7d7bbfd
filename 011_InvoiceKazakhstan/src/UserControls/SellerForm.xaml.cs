/*
 * User control whose code only loads its XAML layout; no DataContext is assigned here, so its
 * bindings depend on the XAML or the hosting element.
 */
using InvoiceKazakhstan.Models;
using System.Windows;
using System.Windows.Controls;
using InvoiceKazakhstan.UserControls;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms.Integration;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для SellerForm.xaml
    /// </summary>
    public partial class SellerForm : UserControl
    {
        public SellerForm()
        {
            InitializeComponent();
        }
    }
}
