using System.Windows;
using LordeRio.ViewModels;

namespace LordeRio.Views
{
    /// <summary>The communicator's window; its DataContext is the MainWindowViewModel of its jobs.</summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            DataContext = new MainWindowViewModel();
        }
    }
}
