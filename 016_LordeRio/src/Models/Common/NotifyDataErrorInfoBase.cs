using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using LordeRio.ViewModels;

namespace LordeRio.Models.Common
{
    /// <summary>
    /// Base for wrappers that report per-property validation errors to WPF bindings through
    /// INotifyDataErrorInfo.
    /// </summary>
    public class NotifyDataErrorInfoBase : BaseViewModel, INotifyDataErrorInfo
    {
        /// <summary>
        /// Keyed by property name. HasErrors is true while any key exists, even one holding an
        /// empty list, so a property with no errors must have its key removed.
        /// </summary>
        protected readonly Dictionary<string, List<string>> Errors;

        /// <summary>
        /// Constructor
        /// </summary>
        protected NotifyDataErrorInfoBase()
        {
            Errors = new Dictionary<string, List<string>>();
        }

        /// <summary>
        /// Get flag indicating if the item has any errors
        /// </summary>
        public bool HasErrors { get { return Errors.Any(); } }

        /// <summary>
        /// Event raised when errors changed
        /// </summary>
        public event System.EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;

        /// <summary>
        /// Get errors for a property
        /// </summary>
        /// <param name="propertyName">Property name to retrieve errors for</param>
        /// <returns>Errors for property</returns>
        public IEnumerable GetErrors(string propertyName)
        {
            // A null name or a property without errors gets an empty sequence, never null.
            if (propertyName == null ||
                !Errors.ContainsKey(propertyName))
            {
                return Enumerable.Empty<string>();
            }

            IEnumerable<string> result = Errors[propertyName];
            return result;
        }

        protected virtual void OnErrorsChanged(string propertyName)
        {
            ErrorsChanged?.Invoke(this, new DataErrorsChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Clear all validation errors
        /// </summary>
        protected void ClearErrors()
        {
            // The keys are copied first because removing entries while enumerating the dictionary
            // would throw. Each cleared property raises ErrorsChanged so its binding drops the
            // error.
            foreach (var propertyName in Errors.Keys.ToList())
            {
                Errors.Remove(propertyName);
                OnErrorsChanged(propertyName);
            }
        }
    }
}
