using System.Windows.Controls;

namespace LordeRio.Views
{
    public partial class UpdateImportItemView : UserControl
    {
        public UpdateImportItemView()
        {
            InitializeComponent();
        }
    }
}
