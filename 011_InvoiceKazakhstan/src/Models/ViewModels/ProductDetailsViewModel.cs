using System.ComponentModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the invoice product card: the product shown, read-only unless the window is
    /// opened editable (or Alt+E is pressed).
    /// </summary>
    public class ProductDetailsViewModel : INotifyPropertyChanged
    {
        private ProductV2 product;
        private bool isNotEditable = true;

        public ProductV2 Product
        {
            get { return product; }
            set
            {
                product = value;
                OnPropertyChanged("Product");
            }
        }

        public bool IsNotEditable
        {
            get { return isNotEditable; }
            set
            {
                isNotEditable = value;
                OnPropertyChanged("IsNotEditable");
            }
        }

        public ProductDetailsViewModel(ProductV2 product)
        {
            Product = product;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
