/*
 * Wraps an import-item update so its fields can be edited through base-class accessors and checked
 * before submission. Every property exposes a current value plus Original and IsChanged readers,
 * all reached by calling base methods without a property name. Validate applies required and
 * length rules and yields at most one message per field, each tagged with that field's name so
 * errors can be matched to the property.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.UpdateImportItem;

namespace LordeRio.Models.Wrapper.UpdateImportItem
{
    /// <summary>
    /// This class overrides no collection or complex-property initializer; Validate is its only
    /// override.
    /// </summary>
    public class UpdateImportItemWrapper : ModelWrapper<Models.WrapModel.UpdateImportItem.UpdateImportItem>
    {
        public UpdateImportItemWrapper(Models.WrapModel.UpdateImportItem.UpdateImportItem model)
            : base(model)
        {
        }

        /// <summary>
        /// Tin, like each property here, is read and written through base calls with no name
        /// argument, and its Original and IsChanged companions below likewise pass none.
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

        public string TaskCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string TaskCodeOriginal { get { return GetOriginalValue<string>(); } }

        public bool TaskCodeIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// The date is nullable so an unset value can be detected. Validate rejects only null, so
        /// any date passes, however old or far ahead.
        /// </summary>
        public System.DateTime? DeclarationDate
        {
            get { return GetValue<System.DateTime?>(); }
            set { SetValue(value); }
        }

        public System.DateTime? DeclarationDateOriginal { get { return GetOriginalValue<System.DateTime?>(); } }

        public bool DeclarationDateIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// The value is unsigned and nullable, so negatives can't be stored. Validate rejects only
        /// null, so a sequence of 0 passes.
        /// </summary>
        public uint? ItemSequence
        {
            get { return GetValue<uint?>(); }
            set { SetValue(value); }
        }

        public uint? ItemSequenceOriginal { get { return GetOriginalValue<uint?>(); } }

        public bool ItemSequenceIsChanged { get { return GetIsChanged(); } }

        public string HSCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string HSCodeOriginal { get { return GetOriginalValue<string>(); } }

        public bool HSCodeIsChanged { get { return GetIsChanged(); } }

        public string ItemClassificationCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ItemClassificationCodeOriginal { get { return GetOriginalValue<string>(); } }

        public bool ItemClassificationCodeIsChanged { get { return GetIsChanged(); } }

        public string ItemCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ItemCodeOriginal { get { return GetOriginalValue<string>(); } }

        public bool ItemCodeIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// This is a reference-typed value object, so Validate's required check compares it to null
        /// rather than testing HasValue.
        /// </summary>
        public Infrastructure.Models.ValueObjects.ImportItemStatusValueObject ImportItemStatus
        {
            get { return GetValue<Infrastructure.Models.ValueObjects.ImportItemStatusValueObject>(); }
            set { SetValue(value); }
        }

        public Infrastructure.Models.ValueObjects.ImportItemStatusValueObject ImportItemStatusOriginal { get { return GetOriginalValue<Infrastructure.Models.ValueObjects.ImportItemStatusValueObject>(); } }

        public bool ImportItemStatusIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// Remark is the only field with tracking members that Validate never checks, so it may be
        /// null or empty.
        /// </summary>
        public string Remark
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string RemarkOriginal { get { return GetOriginalValue<string>(); } }

        public bool RemarkIsChanged { get { return GetIsChanged(); } }

        public string ModifierName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ModifierNameOriginal { get { return GetOriginalValue<string>(); } }

        public bool ModifierNameIsChanged { get { return GetIsChanged(); } }

        public string ModifierId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        public string ModifierIdOriginal { get { return GetOriginalValue<string>(); } }

        public bool ModifierIdIsChanged { get { return GetIsChanged(); } }

        /// <summary>
        /// This iterator runs its checks in declaration order, and only as the caller enumerates.
        /// The fields are checked independently, so a missing Tin still lets every later field be
        /// checked.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Trace: a null Tin gives the required message, and "12345678" gives the length
            // message. Any nine characters pass, letters or spaces included, because only Length
            // is tested.
            if (string.IsNullOrEmpty(Tin))
                yield return new ValidationResult($"Tin is required", new[] { nameof(Tin) });
            else if (Tin.Length != 9)
                yield return new ValidationResult($"Please enter a valid TIN that is 9 digits long", new[] { nameof(Tin) });

            // BranchId follows the same two-step pattern with a length of exactly 2, so "1" and
            // "123" both fail while "AB" passes.
            if (string.IsNullOrEmpty(BranchId))
                yield return new ValidationResult($"BranchId is required", new[] { nameof(BranchId) });
            else if (BranchId.Length != 2)
                yield return new ValidationResult($"Please enter a valid BranchId that is 2 digits long", new[] { nameof(BranchId) });

            if (string.IsNullOrEmpty(TaskCode))
                yield return new ValidationResult($"TaskCode is required", new[] { nameof(TaskCode) });

            if (!DeclarationDate.HasValue)
                yield return new ValidationResult($"DeclarationDate is required", new[] { nameof(DeclarationDate) });

            if (!ItemSequence.HasValue)
                yield return new ValidationResult($"ItemSequence is required", new[] { nameof(ItemSequence) });

            // HSCode and the other code fields below need only a non-empty value; no length or
            // format is enforced.
            if (string.IsNullOrEmpty(HSCode))
                yield return new ValidationResult($"HSCode is required", new[] { nameof(HSCode) });

            if (string.IsNullOrEmpty(ItemClassificationCode))
                yield return new ValidationResult($"ItemClassificationCode is required", new[] { nameof(ItemClassificationCode) });

            if (string.IsNullOrEmpty(ItemCode))
                yield return new ValidationResult($"ItemCode is required", new[] { nameof(ItemCode) });

            if (ImportItemStatus == null)
                yield return new ValidationResult($"ImportItemStatus is required", new[] { nameof(ImportItemStatus) });

            // The modifier fields are required here, so a caller must fill ModifierName and
            // ModifierId before this wrapper validates without errors.
            if (string.IsNullOrEmpty(ModifierName))
                yield return new ValidationResult($"ModifierName is required", new[] { nameof(ModifierName) });

            if (string.IsNullOrEmpty(ModifierId))
                yield return new ValidationResult($"ModifierId is required", new[] { nameof(ModifierId) });

            yield break;
        }
    }
}
