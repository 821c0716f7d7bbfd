/*
 * Shows one posting product by binding the window to the PostingProductInfo passed in.
 */
using System.Windows;
using SelnoLor.Models;

namespace SelnoLor.Views
{
    public partial class PostingProductInfoWindow : Window
    {
        public PostingProductInfoWindow(PostingProductInfo product)
        {
            InitializeComponent();
            DataContext = product;
        }
    }
}
