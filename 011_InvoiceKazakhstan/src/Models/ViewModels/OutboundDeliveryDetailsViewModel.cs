using System.ComponentModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the outbound delivery details dialog: the invoice whose delivery data (terms,
    /// delivery document, consignor and consignee) the dialog shows and edits.
    /// </summary>
    public class OutboundDeliveryDetailsViewModel : INotifyPropertyChanged
    {
        private InvoiceV2 invoice;

        public InvoiceV2 Invoice
        {
            get { return invoice; }
            set
            {
                invoice = value;
                OnPropertyChanged("Invoice");
            }
        }

        public OutboundDeliveryDetailsViewModel(InvoiceV2 invoice)
        {
            Invoice = invoice;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
