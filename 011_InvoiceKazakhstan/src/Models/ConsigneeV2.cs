/*
 * Bindable address, name and tin record with a country code. Each setter stores its value and
 * raises PropertyChanged under the lower-case property name.
 */
using System.ComponentModel;

namespace InvoiceKazakhstan.Models
{
    public class ConsigneeV2 : INotifyPropertyChanged
    {
        string Address;
        /// <summary>
        /// Starts as KZ; because the field is initialised directly, this default raises no
        /// PropertyChanged until countryCode is set.
        /// </summary>
        string CountryCode = "KZ";
        string Name;
        string Tin;
        public string address
        {
            get { return Address; }
            set { Address = value; OnPropertyChanged("address"); }
        }
        public string countryCode
        {
            get { return CountryCode; }
            set { CountryCode = value; OnPropertyChanged("countryCode"); }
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
        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
    }
}
