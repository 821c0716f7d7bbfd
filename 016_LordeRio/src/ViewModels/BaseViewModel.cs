using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace LordeRio.ViewModels
{
    /// <summary>
    /// Base of the view models and wrappers: raises PropertyChanged for a property by its name.
    /// </summary>
    public class BaseViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called from a property without a name, it names that property; an empty name tells the
        /// bindings that every property changed.
        /// </summary>
        public void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Stores a new value in its field and raises PropertyChanged; an equal value changes
        /// nothing and raises nothing.
        /// </summary>
        protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return false;
            }

            field = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
