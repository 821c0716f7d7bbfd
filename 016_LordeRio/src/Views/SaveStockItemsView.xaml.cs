using System.Windows.Controls;

namespace LordeRio.Views
{
    public partial class SaveStockItemsView : UserControl
    {
        public SaveStockItemsView()
        {
            InitializeComponent();
        }
    }
}
