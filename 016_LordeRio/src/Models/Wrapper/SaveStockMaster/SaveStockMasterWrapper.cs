/*
 * Wraps a stock-master record so a view can edit its fields through base-class accessors and check
 * them before saving. The four key fields each have Original and IsChanged readers, while the
 * registrant and modifier fields expose only a current value. Validate turns the current values
 * into at most one message per field, each tagged with that field's name.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SaveStockMaster;

namespace LordeRio.Models.Wrapper.SaveStockMaster
{
    public class SaveStockMasterWrapper : ModelWrapper<SaveStockMasterWrapModel>
    {
        public SaveStockMasterWrapper(SaveStockMasterWrapModel model)
            : base(model)
        {
        }
        /// <summary>
        /// Both initializers are overridden with empty bodies, so this wrapper registers no nested
        /// collections or complex children.
        /// </summary>
        protected override void InitializeCollectionProperties(SaveStockMasterWrapModel model)
        {
        }
        protected override void InitializeComplexProperties(SaveStockMasterWrapModel model)
        {
        }

        /// <summary>
        /// Like every accessor here, this one passes no property name or key, so each member's data
        /// is reached only through the base methods.
        /// </summary>
        public string Tin
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string TinOriginal { get { return GetOriginalValue<string>(); } }

        public bool TinIsChanged { get { return GetIsChanged(); } }

        public string BranchId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string BranchIdOriginal { get { return GetOriginalValue<string>(); } }

        public bool BranchIdIsChanged { get { return GetIsChanged(); } }

        public string ItemCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ItemCodeOriginal { get { return GetOriginalValue<string>(); } }

        public bool ItemCodeIsChanged { get { return GetIsChanged(); } }

        public decimal? RemainQuantity
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }

        public decimal? RemainQuantityOriginal { get { return GetOriginalValue<decimal?>(); } }

        public bool RemainQuantityIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// The registrant and modifier fields have no Original or IsChanged members, and Validate
        /// never inspects them, so any value is accepted, null included.
        /// </summary>
        public string RegistrantName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string RegistrantId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ModifierName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ModifierId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// This runs lazily as an iterator, so a caller that stops enumerating early skips the
        /// checks below it.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Each string field gets either a required message or a length message, never both.
            // Only the length is tested, so "ABCDEFGHI" passes, "12345678" fails, and whitespace
            // counts as present.
            if (string.IsNullOrEmpty(Tin))
                yield return new ValidationResult($"Tin is required", new[] { nameof(Tin) });
            else if (Tin.Length != 9)
                yield return new ValidationResult($"Please enter a valid TIN that is 9 digits long", new[] { nameof(Tin) });

            if (string.IsNullOrEmpty(BranchId))
                yield return new ValidationResult($"BranchId is required", new[] { nameof(BranchId) });
            else if (BranchId.Length != 2)
                yield return new ValidationResult($"Please enter a valid BranchId that is 2 digits long", new[] { nameof(BranchId) });

            if (string.IsNullOrEmpty(ItemCode))
                yield return new ValidationResult($"ItemCode is required", new[] { nameof(ItemCode) });

            // Only null is rejected, so a RemainQuantity of 0 or a negative amount passes.
            if (!RemainQuantity.HasValue)
                yield return new ValidationResult($"RemainQuantity is required", new[] { nameof(RemainQuantity) });

            yield break;
        }
    }
}
