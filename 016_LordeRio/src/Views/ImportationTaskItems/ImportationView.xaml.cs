/*
 * Loads the control's XAML through InitializeComponent; it adds no other behavior.
 */
using System.Windows.Controls;

namespace LordeRio.Views.ImportationTaskItems
{
    public partial class ImportationView : UserControl
    {
        public ImportationView()
        {
            InitializeComponent();
        }
    }
}
