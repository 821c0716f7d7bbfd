/*
 * Lets the user pick a warehouse good from a list. Select closes the dialog with a true result
 * only once a good is chosen.
 */
using System.Windows;
using SelnoLor.ViewModels;

namespace SelnoLor.Views
{
    public partial class SelectGoodWindow : Window
    {
        public SelectGoodWindow()
        {
            InitializeComponent();
            DataContext = new SelectGoodViewModel();
        }

        private void Select_Click(object sender, RoutedEventArgs e)
        {
            if (((SelectGoodViewModel)DataContext).SelectedGood != null)
                DialogResult = true;
        }
    }
}
