/*
 * Wraps a SaveBranchCustomerWrapModel for editing a branch customer record, reading and writing
 * each value through the base ModelWrapper. Most properties have Original and IsChanged accessors,
 * but the registrant and modifier fields have only get and set. The two Initialize overrides are
 * empty, so this wrapper sets up no collection or nested properties. Validate checks that the key
 * fields are present and that Tin and BranchId have exact lengths.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SaveBranchCustomer;

namespace LordeRio.Models.Wrapper.SaveBranchCustomer
{
    public class SaveBranchCustomerWrapper : ModelWrapper<SaveBranchCustomerWrapModel>
    {
        public SaveBranchCustomerWrapper(SaveBranchCustomerWrapModel model) : base(model)
        {
        }

        /// <summary>
        /// Sets up no collection properties for this wrapper.
        /// </summary>
        protected override void InitializeCollectionProperties(SaveBranchCustomerWrapModel model)
        {
        }

        /// <summary>
        /// Likewise sets up no complex (nested) properties.
        /// </summary>
        protected override void InitializeComplexProperties(SaveBranchCustomerWrapModel model)
        {
        }

        /// <summary>
        /// Validate requires this to be non-empty and exactly 9 characters long.
        /// </summary>
        public string Tin
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string TinOriginal => GetOriginalValue<string>();
        public bool TinIsChanged => GetIsChanged(nameof(Tin));

        /// <summary>
        /// Validate requires this to be non-empty and exactly 2 characters long.
        /// </summary>
        public string BranchId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string BranchIdOriginal => GetOriginalValue<string>();
        public bool BranchIdIsChanged => GetIsChanged(nameof(BranchId));

        public string CustomerNumber
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string CustomerNumberOriginal => GetOriginalValue<string>();
        public bool CustomerNumberIsChanged => GetIsChanged(nameof(CustomerNumber));

        public string CustomerTin
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string CustomerTinOriginal => GetOriginalValue<string>();
        public bool CustomerTinIsChanged => GetIsChanged(nameof(CustomerTin));

        public string CustomerName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string CustomerNameOriginal => GetOriginalValue<string>();
        public bool CustomerNameIsChanged => GetIsChanged(nameof(CustomerName));

        public string Address
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string AddressOriginal => GetOriginalValue<string>();
        public bool AddressIsChanged => GetIsChanged(nameof(Address));

        public string Contact
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ContactOriginal => GetOriginalValue<string>();
        public bool ContactIsChanged => GetIsChanged(nameof(Contact));

        public string Email
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string EmailOriginal => GetOriginalValue<string>();
        public bool EmailIsChanged => GetIsChanged(nameof(Email));

        public string FaxNumber
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string FaxNumberOriginal => GetOriginalValue<string>();
        public bool FaxNumberIsChanged => GetIsChanged(nameof(FaxNumber));

        /// <summary>
        /// A plain bool with no unset state, so Validate has nothing to check for it.
        /// </summary>
        public bool UsedYesNo
        {
            get => GetValue<bool>();
            set => SetValue(value);
        }

        public bool UsedYesNoOriginal => GetOriginalValue<bool>();
        public bool UsedYesNoIsChanged => GetIsChanged(nameof(UsedYesNo));

        public string Remark
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string RemarkOriginal => GetOriginalValue<string>();
        public bool RemarkIsChanged => GetIsChanged(nameof(Remark));

        /// <summary>
        /// The registrant and modifier values have no Original or IsChanged accessors, so their
        /// edits cannot be queried through this wrapper the way the other fields can.
        /// </summary>
        public string RegistrantName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string RegistrantId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ModifierName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ModifierId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        /// <summary>
        /// Each rule yields on its own, so one call can report several fields. For Tin and BranchId
        /// the length check runs only when the value is non-empty, so an empty value produces only
        /// the required message and not a length message as well.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate( ValidationContext validationContext )
        {
            if(string.IsNullOrEmpty(Tin)) {
                yield return new ValidationResult("Tin is required", new []{nameof(Tin)});
            } else if(Tin.Length != 9) {
                yield return new ValidationResult("Please enter a valid TIN that is 9 digits long", new []{nameof(Tin)});
            }
            
            if(string.IsNullOrEmpty(BranchId)) {
                yield return new ValidationResult("BranchId is required", new []{nameof(BranchId)});
            } else if(BranchId.Length != 2) {
                yield return new ValidationResult("Please enter a valid BranchId that is 2 digits long", new []{nameof(BranchId)});
            }
            
            if(string.IsNullOrEmpty(CustomerNumber)) {
                yield return new ValidationResult("CustomerNumber is required", new []{nameof(CustomerNumber)});
            }
            
            // CustomerTin is required but, unlike Tin, has no length check, so any non-empty value
            // passes.
            if(string.IsNullOrEmpty(CustomerTin)) {
                yield return new ValidationResult("CustomerTin is required", new []{nameof(CustomerTin)});
            }
            
            if(string.IsNullOrEmpty(CustomerName)) {
                yield return new ValidationResult("CustomerName is required", new []{nameof(CustomerName)});
            }
            
            if(string.IsNullOrEmpty(CustomerName)) {
                yield return new ValidationResult("CustomerName is required", new []{nameof(CustomerName)});
            }
        }
    }
}
