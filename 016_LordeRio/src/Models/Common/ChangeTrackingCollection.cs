/*
 * Keeps a reference snapshot of its items so it can report changes, accept them, or roll them
 * back, while forwarding item notifications. Items are tracked through their PropertyChanged
 * events: handlers attach at construction and whenever items arrive, and detach when items leave
 * or are cleared. Collection-level IsChanged and IsValid notifications fire after every membership
 * change and whenever an item reports either property.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;

namespace LordeRio.Models.Common
{
    /// <summary>
    /// A list of wrappers that knows its items as they were: it is changed while an item was
    /// added, removed or changed, and valid while every item is.
    /// </summary>
    public class ChangeTrackingCollection<T> : ObservableCollection<T>, IValidatableTrackingObject
        where T : class, IValidatableTrackingObject
    {
        /// <summary>
        /// Snapshot of item references from construction or the last AcceptChanges. Membership is
        /// compared with Contains, meaning Equals, which is reference equality unless T overrides
        /// it.
        /// </summary>
        private List<T> _originalItems;

        public ChangeTrackingCollection(IEnumerable<T> items) : base(items)
        {
            // The base constructor copies the items without raising CollectionChanged, so
            // OnCollectionChanged does not run for them; the snapshot and the handler wiring must
            // be done here by hand.
            _originalItems = this.ToList();
            foreach (var item in this)
            {
                item.PropertyChanged += ItemPropertyChanged;
            }
        }

        /// <summary>
        /// Swapping one item for a new one keeps Count the same, but the new item is missing from
        /// the snapshot, so the result is true; reordering the same items alone gives false.
        /// </summary>
        public bool IsChanged => Count != _originalItems.Count || this.Any(i => !_originalItems.Contains(i) || i.IsChanged);

        /// <summary>
        /// An empty collection counts as valid, since All over no items is true.
        /// </summary>
        public bool IsValid => this.All(i => i.IsValid);

        public void AcceptChanges()
        {
            foreach (var item in this)
            {
                item.AcceptChanges();
            }
            // Items accept first so that their own IsChanged is cleared; then the current contents
            // become the new snapshot.
            _originalItems = this.ToList();
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(IsChanged)));
        }

        public void RejectChanges()
        {
            var originalItems = _originalItems;
            foreach (var item in this)
            {
                // Clear raises a Reset whose OldItems is null, so OnCollectionChanged cannot
                // detach these handlers; without this loop each rejected item would stay
                // subscribed twice after Add.
                item.PropertyChanged -= ItemPropertyChanged;
            }
            Clear();
            foreach (var item in originalItems)
            {
                item.RejectChanges();
                // Each item is rolled back before re-adding, and Add attaches its handler again
                // through OnCollectionChanged.
                Add(item);
            }
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(IsChanged)));
        }

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            // Null OldItems or NewItems, as in Reset, fall back to an empty sequence so nothing is
            // dereferenced.
            foreach (var item in e.OldItems?.Cast<T>() ?? Enumerable.Empty<T>())
            {
                item.PropertyChanged -= ItemPropertyChanged;
            }
            foreach (var item in e.NewItems?.Cast<T>() ?? Enumerable.Empty<T>())
            {
                item.PropertyChanged += ItemPropertyChanged;
            }
            base.OnCollectionChanged(e);
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(IsChanged)));
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(IsValid)));
        }

        private void ItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these two names are forwarded, with the item's own event args; changes to other
            // item properties do not reach listeners on the collection.
            if (e.PropertyName == nameof(IsChanged) || e.PropertyName == nameof(IsValid))
            {
                OnPropertyChanged(e);
            }
        }
    }
}
