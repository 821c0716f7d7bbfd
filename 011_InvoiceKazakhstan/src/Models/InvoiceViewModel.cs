using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// View model of the older invoice window (MainWindow): the invoice built from an SNT, the
    /// criteria of the list it came from, and the toolbar's commands.
    /// </summary>
    public partial class InvoiceViewModel : INotifyPropertyChanged
    {
        private MyInvoiceInfo invoiceInfo;
        private bool godMode;

        public MyInvoiceInfo InvoiceInfo
        {
            get { return invoiceInfo; }
            set
            {
                invoiceInfo = value;
                OnPropertyChanged("InvoiceInfo");
            }
        }

        public Criteria Criteria { get; set; }

        /// <summary>Alt+G in the window: lets every field be edited.</summary>
        public bool GodMode
        {
            get { return godMode; }
            set
            {
                godMode = value;
                OnPropertyChanged("GodMode");
            }
        }

        public InvoiceViewModel(MyInvoiceInfo myInvoiceInfo, Criteria criteria)
        {
            InvoiceInfo = myInvoiceInfo;
            Criteria = criteria;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
