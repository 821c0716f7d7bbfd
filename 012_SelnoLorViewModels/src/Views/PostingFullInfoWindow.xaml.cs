/*
 * Shows one posting's details by binding the window to the PostingInfo passed in.
 */
using System.Windows;
using SelnoLor.Models;

namespace SelnoLor.Views
{
    public partial class PostingFullInfoWindow : Window
    {
        public PostingFullInfoWindow(PostingInfo posting)
        {
            InitializeComponent();
            DataContext = posting;
        }
    }
}
