using System.ComponentModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the universal form window: the form shown and whether it may be sent (the
    /// journal opens forms read-only).
    /// </summary>
    public class UFormManagerViewModel : INotifyPropertyChanged
    {
        private UFormV1 uForm;
        private bool isSendable;

        public UFormV1 UForm
        {
            get { return uForm; }
            set
            {
                uForm = value;
                OnPropertyChanged("UForm");
            }
        }

        public bool IsSendable
        {
            get { return isSendable; }
            set
            {
                isSendable = value;
                OnPropertyChanged("IsSendable");
            }
        }

        public UFormManagerViewModel(UFormV1 uForm)
        {
            UForm = uForm;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
