using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Runtime.CompilerServices;

namespace LordeRio.Models.Common
{
    /// <summary>
    /// Wraps a model for editing: each wrapper property reads and writes the model's property of
    /// the same name, remembers the value it had before the first change (Original, IsChanged),
    /// can take back or keep the changes, and validates after every change. Item lists and
    /// wrapped sub-models that are registered count in IsChanged and IsValid.
    /// </summary>
    public class ModelWrapper<T> : NotifyDataErrorInfoBase, IValidatableTrackingObject, IValidatableObject
        where T : class
    {
        private readonly Dictionary<string, object> _originalValues = new Dictionary<string, object>();
        private readonly List<IValidatableTrackingObject> _trackingObjects = new List<IValidatableTrackingObject>();

        public ModelWrapper(T model)
        {
            Model = model ?? throw new ArgumentNullException(nameof(model));
            InitializeComplexProperties(model);
            InitializeCollectionProperties(model);
            Validate();
        }

        public T Model { get; }

        /// <summary>True while a property, a registered list or a sub-model differs from its original.</summary>
        public bool IsChanged => _originalValues.Count > 0 || _trackingObjects.Any(t => t.IsChanged);

        public bool IsValid => !HasErrors && _trackingObjects.All(t => t.IsValid);

        /// <summary>Keeps the current values as the originals.</summary>
        public void AcceptChanges()
        {
            _originalValues.Clear();
            foreach (var trackingObject in _trackingObjects)
            {
                trackingObject.AcceptChanges();
            }
            OnPropertyChanged("");
        }

        /// <summary>Puts the original values back.</summary>
        public void RejectChanges()
        {
            foreach (var originalValue in _originalValues)
            {
                typeof(T).GetProperty(originalValue.Key).SetValue(Model, originalValue.Value);
            }
            _originalValues.Clear();
            foreach (var trackingObject in _trackingObjects)
            {
                trackingObject.RejectChanges();
            }
            Validate();
            OnPropertyChanged("");
        }

        protected virtual void InitializeCollectionProperties(T model)
        {
        }

        protected virtual void InitializeComplexProperties(T model)
        {
        }

        protected TValue GetValue<TValue>([CallerMemberName] string propertyName = null)
        {
            return (TValue)typeof(T).GetProperty(propertyName).GetValue(Model);
        }

        /// <summary>
        /// The value before the first change. Called without a name from a property XOriginal, it
        /// gives the original of X.
        /// </summary>
        protected TValue GetOriginalValue<TValue>([CallerMemberName] string propertyName = null)
        {
            propertyName = ModelPropertyName(propertyName, "Original");
            return _originalValues.ContainsKey(propertyName)
                ? (TValue)_originalValues[propertyName]
                : GetValue<TValue>(propertyName);
        }

        /// <summary>Called without a name from a property XIsChanged, it tells whether X changed.</summary>
        protected bool GetIsChanged([CallerMemberName] string propertyName = null)
        {
            return _originalValues.ContainsKey(ModelPropertyName(propertyName, "IsChanged"));
        }

        protected void SetValue<TValue>(TValue newValue, [CallerMemberName] string propertyName = null)
        {
            var propertyInfo = typeof(T).GetProperty(propertyName);
            var currentValue = propertyInfo.GetValue(Model);
            if (Equals(currentValue, newValue))
            {
                return;
            }

            if (!_originalValues.ContainsKey(propertyName))
            {
                _originalValues.Add(propertyName, currentValue);
            }
            else if (Equals(_originalValues[propertyName], newValue))
            {
                _originalValues.Remove(propertyName);
            }
            propertyInfo.SetValue(Model, newValue);
            Validate();
            OnPropertyChanged(propertyName);
            OnPropertyChanged(propertyName + "IsChanged");
            OnPropertyChanged(nameof(IsChanged));
        }

        /// <summary>Keeps a model list in step with its wrapper list and tracks the wrappers.</summary>
        protected void RegisterCollection<TWrapper, TModel>(ChangeTrackingCollection<TWrapper> wrapperCollection, List<TModel> modelCollection)
            where TWrapper : ModelWrapper<TModel>
            where TModel : class
        {
            wrapperCollection.CollectionChanged += (s, e) =>
            {
                modelCollection.Clear();
                modelCollection.AddRange(wrapperCollection.Select(w => w.Model));
                Validate();
            };
            RegisterTrackingObject(wrapperCollection);
        }

        protected void RegisterComplex<TModel>(ModelWrapper<TModel> wrapper)
            where TModel : class
        {
            RegisterTrackingObject(wrapper);
        }

        private void RegisterTrackingObject(IValidatableTrackingObject trackingObject)
        {
            _trackingObjects.Add(trackingObject);
            trackingObject.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == nameof(IsChanged) || e.PropertyName == nameof(IsValid))
                {
                    OnPropertyChanged(e.PropertyName);
                }
            };
        }

        /// <summary>Runs the wrapper's rules and keeps their messages by property.</summary>
        public void Validate()
        {
            ClearErrors();
            var results = new List<ValidationResult>();
            Validator.TryValidateObject(this, new ValidationContext(this), results, true);
            foreach (var propertyName in results.SelectMany(r => r.MemberNames).Distinct().ToList())
            {
                Errors[propertyName] = results.Where(r => r.MemberNames.Contains(propertyName)).Select(r => r.ErrorMessage).Distinct().ToList();
                OnErrorsChanged(propertyName);
            }
            OnPropertyChanged(nameof(IsValid));
        }

        public virtual IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            yield break;
        }

        /// <summary>The model property that a property named X + suffix stands for.</summary>
        private static string ModelPropertyName(string propertyName, string suffix)
        {
            return propertyName.EndsWith(suffix) && typeof(T).GetProperty(propertyName) == null
                ? propertyName.Substring(0, propertyName.Length - suffix.Length)
                : propertyName;
        }
    }
}
