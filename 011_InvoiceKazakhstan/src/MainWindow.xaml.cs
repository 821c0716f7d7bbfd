/*
 * Shows an invoice in a WPF window bound to an InvoiceViewModel built from the invoice info and
 * criteria, and Alt+G toggles the view model's GodMode.
 */
using System.Windows;
using System.Windows.Input;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan {
  /// <summary>
  /// Interaction logic for MainWindow.xaml
  /// </summary>
  public partial class MainWindow : Window {
    public MainWindow(MyInvoiceInfo myInvoiceInfo, Criteria criteria) {
      InitializeComponent();
      InvoiceViewModel invoiceViewModel = new InvoiceViewModel(myInvoiceInfo, criteria);
      DataContext = invoiceViewModel;
    }

    private void StackPanel_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e) {
    }

    private void Window_KeyDown(object sender, KeyEventArgs e) {
      // The Alt test masks Modifiers, so Alt+G still toggles when Shift or Ctrl is also held.
      if ((Keyboard.Modifiers & ModifierKeys.Alt) == ModifierKeys.Alt
     && Keyboard.IsKeyDown(Key.G)) {
        ((InvoiceViewModel)DataContext).GodMode = !((InvoiceViewModel)DataContext).GodMode;
      }
    }
  }
}
