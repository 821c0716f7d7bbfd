/*
 * Bindable address, name and tin record. Each setter stores its value and then raises
 * PropertyChanged under the lower-case property name, so bound controls refresh.
 */
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    public class Consignor : INotifyPropertyChanged
    {
        string Address;
        string Name;
        string Tin;
        public string address
        {
            get { return Address; }
            set { Address = value; OnPropertyChanged("address"); }
        }
        public string name
        {
            get { return Name; }
            set { Name = value; OnPropertyChanged("name"); }
        }
        public string tin
        {
            get { return Tin; }
            set { Tin = value; OnPropertyChanged("tin"); }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Does nothing when no handler is subscribed, because of the null-conditional invoke.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
             PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
    }
}
