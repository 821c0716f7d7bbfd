/*
 * Builds the postings manager window, giving each new window its own new PostingManagerViewModel
 * as data context.
 */
using System.Windows;
using SelnoLor.ViewModels;

namespace SelnoLor.Views
{
    /// <summary>The postings manager's window.</summary>
    public partial class PostingManagerWindow : Window
    {
        public PostingManagerWindow()
        {
            InitializeComponent();
            DataContext = new PostingManagerViewModel();
        }
    }
}
