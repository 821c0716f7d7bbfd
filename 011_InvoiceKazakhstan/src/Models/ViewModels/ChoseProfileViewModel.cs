/*
 * Holds the profiles handed in at construction in an observable list and tracks which one is
 * selected, so a bound view can show the list and read back the choice. Both properties raise
 * PropertyChanged when set, through OnPropertyChanged.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class ChoseProfileViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<SessionService.profileInfo> profiles = new ObservableCollection<SessionService.profileInfo>();


        public ObservableCollection<SessionService.profileInfo> Profiles
        {
            get { return profiles; }
            set
            {
                profiles = value;
                OnPropertyChanged("Profiles");
            }
        }

        private SessionService.profileInfo selectedProfile;
        public SessionService.profileInfo SelectedProfile
        {
            get { return selectedProfile; }
            set
            {
                // Null assignments are ignored, so once a profile has been chosen the selection
                // keeps its last non-null value even if the view clears it.
                if (value != null)
                {
                    selectedProfile = value;
                    OnPropertyChanged("SelectedProfile");
                }
            }
        }


        /// <summary>
        /// Copies the array items into the existing collection in their order; an empty array
        /// leaves the list empty, and a null array throws when the foreach starts.
        /// </summary>
        public ChoseProfileViewModel(SessionService.profileInfo[] profInfos)
        {
            foreach (SessionService.profileInfo info in profInfos)
            {
                profiles.Add(info);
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
