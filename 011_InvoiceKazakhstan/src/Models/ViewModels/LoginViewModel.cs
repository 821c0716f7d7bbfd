using System.ComponentModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// View model of the login window: only the busy flag that blocks a second sign-in while the
    /// session is being created.
    /// </summary>
    public class LoginViewModel : INotifyPropertyChanged
    {
        private bool isLoading;

        public bool IsLoading
        {
            get { return isLoading; }
            set
            {
                isLoading = value;
                OnPropertyChanged("IsLoading");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
