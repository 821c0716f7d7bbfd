/*
 * Loads the control's XAML through InitializeComponent and adds nothing else.
 */
using System.Windows.Controls;

namespace LordeRio.Views
{
    public partial class NewPurchaseView : UserControl
    {
        public NewPurchaseView()
        {
            InitializeComponent();
        }
    }
}
