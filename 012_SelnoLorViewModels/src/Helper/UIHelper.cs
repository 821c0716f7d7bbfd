/*
 * Shows the given text in a message box titled "Ozon".
 */
using System.Windows;

namespace SelnoLor.Helper
{
    public static class UIHelper
    {
        public static void ShowMessage(string message)
        {
            MessageBox.Show(message, "Ozon");
        }
    }
}
