using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// The invoice's product lines, from the window's view model.
    /// </summary>
    public partial class ProductsDataGrid_SupperDesign : UserControl
    {
        public ProductsDataGrid_SupperDesign()
        {
            InitializeComponent();
        }
    }
}
