using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SaveBranchInsurance;

namespace LordeRio.Models.Wrapper.SaveBranchInsurance
{
    /// <summary>
    /// SaveBranchInsuranceWrapper class.
    /// </summary>
    /// <seealso cref="ModelWrapper{SaveBranchInsuranceWrapModel}" />
    public class SaveBranchInsuranceWrapper : ModelWrapper<SaveBranchInsuranceWrapModel>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SaveBranchInsuranceWrapper"/> class.
        /// </summary>
        /// <param name="model">The model.</param>
        public SaveBranchInsuranceWrapper(SaveBranchInsuranceWrapModel model) : base(model)
        {
        }

        /// <summary>
        /// Initializes the collection properties.
        /// </summary>
        /// <param name="model">The model.</param>
        protected override void InitializeCollectionProperties(SaveBranchInsuranceWrapModel model)
        {

        }

        /// <summary>
        /// Initializes the complex properties.
        /// </summary>
        /// <param name="model">The model.</param>
        protected override void InitializeComplexProperties(SaveBranchInsuranceWrapModel model)
        {

        }

        /// <summary>
        /// Gets or sets the Tin.
        /// </summary>
        /// <value>
        /// The Tin.
        /// </value>
        public string Tin
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Tin.
        /// </summary>
        public string TinOriginal => GetOriginalValue<string>(nameof(Tin));

        /// <summary>
        /// Gets a value indicating whether this instance is Tin changed.
        /// </summary>
        public bool TinIsChanged => GetIsChanged(nameof(Tin));

        /// <summary>
        /// Gets or sets the BranchId.
        /// </summary>
        /// <value>
        /// The BranchId.
        /// </value>
        public string BranchId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of BranchId.
        /// </summary>
        public string BranchIdOriginal => GetOriginalValue<string>(nameof(BranchId));

        /// <summary>
        /// Gets a value indicating whether this instance is BranchId changed.
        /// </summary>
        public bool BranchIdIsChanged => GetIsChanged(nameof(BranchId));

        /// <summary>
        /// Gets or sets the insurance code.
        /// </summary>
        /// <value>
        /// The insurance code.
        /// </value>
        public string InsuranceCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of InsuranceCode.
        /// </summary>
        public string InsuranceCodeOriginal => GetOriginalValue<string>(nameof(InsuranceCode));

        /// <summary>
        /// Gets a value indicating whether this instance is InsuranceCode changed.
        /// </summary>
        public bool InsuranceCodeIsChanged => GetIsChanged(nameof(InsuranceCode));

        /// <summary>
        /// Gets or sets the name of the insurance.
        /// </summary>
        /// <value>
        /// The name of the insurance.
        /// </value>
        public string InsuranceName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of InsuranceName.
        /// </summary>
        public string InsuranceNameOriginal => GetOriginalValue<string>(nameof(InsuranceName));

        /// <summary>
        /// Gets a value indicating whether this instance is InsuranceName changed.
        /// </summary>
        public bool InsuranceNameIsChanged => GetIsChanged(nameof(InsuranceName));

        /// <summary>
        /// Gets or sets the premium rate.
        /// </summary>
        /// <value>
        /// The premium rate.
        /// </value>
        public uint? PremiumRate
        {
            // PremiumRate is unsigned, so a negative rate cannot be stored at all. Null means "not
            // set" and is what Validate rejects.
            get { return GetValue<uint?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of PremiumRate.
        /// </summary>
        public uint? PremiumRateOriginal => GetOriginalValue<uint?>(nameof(PremiumRate));

        /// <summary>
        /// Gets a value indicating whether this instance is PremiumRate changed.
        /// </summary>
        public bool PremiumRateIsChanged => GetIsChanged(nameof(PremiumRate));

        /// <summary>
        /// Gets or sets the used yes no.
        /// </summary>
        /// <value>
        /// The used yes no.
        /// </value>
        public bool UsedYesNo
        {
            // UsedYesNo is a non-nullable bool, false unless set, so it always has a value and is
            // not validated.
            get { return GetValue<bool>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of UsedYesNo.
        /// </summary>
        public bool UsedYesNoOriginal => GetOriginalValue<bool>(nameof(UsedYesNo));

        /// <summary>
        /// Gets a value indicating whether this instance is UsedYesNo changed.
        /// </summary>
        public bool UsedYesNoIsChanged => GetIsChanged(nameof(UsedYesNo));

        /// <summary>
        /// Gets or sets the name of the registrant.
        /// </summary>
        /// <value>
        /// The name of the registrant.
        /// </value>
        public string RegistrantName
        {
            // The registrant and modifier fields have no Original or IsChanged counterparts and
            // are not required by Validate.
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the registrant identifier.
        /// </summary>
        /// <value>
        /// The registrant identifier.
        /// </value>
        public string RegistrantId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the name of the modifier.
        /// </summary>
        /// <value>
        /// The name of the modifier.
        /// </value>
        public string ModifierName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the modifier identifier.
        /// </summary>
        /// <value>
        /// The modifier identifier.
        /// </value>
        public string ModifierId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Validates the specified context.
        /// </summary>
        /// <param name="validationContext">The validation context.</param>
        /// <returns></returns>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Results are produced lazily and in field order. IsNullOrEmpty treats a
            // whitespace-only value as present.
            if (string.IsNullOrEmpty(this.Tin))
            {
                yield return new ValidationResult($"Tin is required", new[] { nameof(this.Tin) });
            }
            else if (this.Tin.Length != 9)
            {
                // The length check runs only when a TIN is present, so a missing TIN gives one
                // message. It counts characters and requires exactly 9.
                yield return new ValidationResult($"Please enter a valid TIN that is 9 digits long", new[] { nameof(this.Tin) });
            }
            if (string.IsNullOrEmpty(this.BranchId))
            {
                yield return new ValidationResult($"BranchId is required", new[] { nameof(this.BranchId) });
            }
            else if (this.BranchId.Length != 2)
            {
                // BranchId must be exactly 2 characters once present. For example, "01" passes and
                // "1" fails.
                yield return new ValidationResult($"Please enter a valid BranchId that is 2 digits long", new[] { nameof(this.BranchId) });
            }
            // InsuranceCode and InsuranceName are checked only for presence, with no length or
            // format rule.
            if (string.IsNullOrEmpty(this.InsuranceCode))
            {
                yield return new ValidationResult($"InsuranceCode is required", new[] { nameof(this.InsuranceCode) });
            }
            if (string.IsNullOrEmpty(this.InsuranceName))
            {
                yield return new ValidationResult($"InsuranceName is required", new[] { nameof(this.InsuranceName) });
            }
            // Only presence is checked. A rate of 0 passes, and no upper bound is enforced.
            if (!this.PremiumRate.HasValue)
            {
                yield return new ValidationResult($"PremiumRate is required", new[] { nameof(this.PremiumRate) });
            }
        }
    }
}
