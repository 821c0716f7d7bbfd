using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SaveStockItems;

namespace LordeRio.Models.Wrapper.SaveStockItems
{
    /// <summary>
    /// SaveStockItemsRWWrapper class.
    /// </summary>
    /// <seealso cref="ModelWrapper{SaveStockItemsRWWrapModel}" />
    public class SaveStockItemsRWWrapper : ModelWrapper<SaveStockItemsRWWrapModel>
    {
        /// <summary>
        /// The recalculate in progress.
        /// </summary>
        private bool recalcInProgress;

        /// <summary>
        /// Initializes a new instance of the <see cref="SaveStockItemsRWWrapper"/> class.
        /// </summary>
        /// <param name="model">The model.</param>
        public SaveStockItemsRWWrapper(SaveStockItemsRWWrapModel model) : base(model)
        {
        }

        /// <summary>
        /// Gets or sets the item list.
        /// </summary>
        /// <value>
        /// The item list.
        /// </value>
        public ChangeTrackingCollection<SaveStockItemInfoRWWrapper> ItemList { get; private set; }

        /// <summary>
        /// Initializes the collection properties.
        /// </summary>
        /// <param name="model">The model.</param>
        protected override void InitializeCollectionProperties(SaveStockItemsRWWrapModel model)
        {
            // model.ItemList must be non-null. An empty list is accepted and later yields zero
            // totals. The exception's parameter name comes out as "ItemList", because nameof keeps
            // only the last member name.
            if (model.ItemList == null)
            {
                throw new ArgumentException("ItemList cant be null", nameof(model.ItemList));
            }

            // One item wrapper is built per model item, in the model's order. ItemList is assigned
            // only here, as its setter is private, so the collection instance stays the same for
            // the wrapper's lifetime.
            ItemList =
                new ChangeTrackingCollection<SaveStockItemInfoRWWrapper>(model.ItemList.Select(e => new SaveStockItemInfoRWWrapper(e)));
            // The wrapper collection is registered together with the model list its items were
            // built from, so both sides refer to the same underlying items.
            RegisterCollection(ItemList, model.ItemList);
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
        /// Gets or sets the stored and released number.
        /// </summary>
        /// <value>
        /// The stored and released number.
        /// </value>
        public long? StoredAndReleasedNumber
        {
            get { return GetValue<long?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of StoredAndReleasedNumber.
        /// </summary>
        public long? StoredAndReleasedNumberOriginal => GetOriginalValue<long?>(nameof(StoredAndReleasedNumber));

        /// <summary>
        /// Gets a value indicating whether this instance is StoredAndReleasedNumber changed.
        /// </summary>
        public bool StoredAndReleasedNumberIsChanged => GetIsChanged(nameof(StoredAndReleasedNumber));

        /// <summary>
        /// Gets or sets the original stored and released number.
        /// </summary>
        /// <value>
        /// The original stored and released number.
        /// </value>
        public long? OriginalStoredAndReleasedNumber
        {
            get { return GetValue<long?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of OriginalStoredAndReleasedNumber.
        /// </summary>
        public long? OriginalStoredAndReleasedNumberOriginal => GetOriginalValue<long?>(nameof(OriginalStoredAndReleasedNumber));

        /// <summary>
        /// Gets a value indicating whether this instance is OriginalStoredAndReleasedNumber changed.
        /// </summary>
        public bool OriginalStoredAndReleasedNumberIsChanged => GetIsChanged(nameof(OriginalStoredAndReleasedNumber));

        /// <summary>
        /// Gets or sets the type of the registration.
        /// </summary>
        /// <value>
        /// The type of the registration.
        /// </value>
        public RegistrationTypeValueObject RegistrationType
        {
            get { return GetValue<RegistrationTypeValueObject>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of RegistrationType.
        /// </summary>
        public RegistrationTypeValueObject RegistrationTypeOriginal => GetOriginalValue<RegistrationTypeValueObject>(nameof(RegistrationType));

        /// <summary>
        /// Gets a value indicating whether this instance is RegistrationType changed.
        /// </summary>
        public bool RegistrationTypeIsChanged => GetIsChanged(nameof(RegistrationType));

        /// <summary>
        /// Gets or sets the customer tin.
        /// </summary>
        /// <value>
        /// The customer tin.
        /// </value>
        public string CustomerTin
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of CustomerTin.
        /// </summary>
        public string CustomerTinOriginal => GetOriginalValue<string>(nameof(CustomerTin));

        /// <summary>
        /// Gets a value indicating whether this instance is CustomerTin changed.
        /// </summary>
        public bool CustomerTinIsChanged => GetIsChanged(nameof(CustomerTin));

        /// <summary>
        /// Gets or sets the name of the customer.
        /// </summary>
        /// <value>
        /// The name of the customer.
        /// </value>
        public string CustomerName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of CustomerName.
        /// </summary>
        public string CustomerNameOriginal => GetOriginalValue<string>(nameof(CustomerName));

        /// <summary>
        /// Gets a value indicating whether this instance is CustomerName changed.
        /// </summary>
        public bool CustomerNameIsChanged => GetIsChanged(nameof(CustomerName));

        /// <summary>
        /// Gets or sets the customer branch office id.
        /// </summary>
        /// <value>
        /// The customer branch office id.
        /// </value>
        public string CustomerBranchOfficeId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of CustomerBranchOfficeId.
        /// </summary>
        public string CustomerBranchOfficeIdOriginal => GetOriginalValue<string>(nameof(CustomerBranchOfficeId));

        /// <summary>
        /// Gets a value indicating whether this instance is CustomerBranchOfficeId changed.
        /// </summary>
        public bool CustomerBranchOfficeIdIsChanged => GetIsChanged(nameof(CustomerBranchOfficeId));

        /// <summary>
        /// Gets or sets the type of the stored and released.
        /// </summary>
        /// <value>
        /// The type of the stored and released.
        /// </value>
        public StockInOutTypeValueObject StoredAndReleasedType
        {
            get { return GetValue<StockInOutTypeValueObject>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of StoredAndReleasedType.
        /// </summary>
        public StockInOutTypeValueObject StoredAndReleasedTypeOriginal => GetOriginalValue<StockInOutTypeValueObject>(nameof(StoredAndReleasedType));

        /// <summary>
        /// Gets a value indicating whether this instance is StoredAndReleasedType changed.
        /// </summary>
        public bool StoredAndReleasedTypeIsChanged => GetIsChanged(nameof(StoredAndReleasedType));

        /// <summary>
        /// Gets or sets the occurred date.
        /// </summary>
        /// <value>
        /// The occurred date.
        /// </value>
        public DateTime? OccurredDate
        {
            get { return GetValue<DateTime?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of OccurredDate.
        /// </summary>
        public DateTime? OccurredDateOriginal => GetOriginalValue<DateTime?>(nameof(OccurredDate));

        /// <summary>
        /// Gets a value indicating whether this instance is OccurredDate changed.
        /// </summary>
        public bool OccurredDateIsChanged => GetIsChanged(nameof(OccurredDate));

        /// <summary>
        /// Gets or sets the total item count.
        /// </summary>
        /// <value>
        /// The total item count.
        /// </value>
        public uint? TotalItemCount
        {
            get { return GetValue<uint?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of TotalItemCount.
        /// </summary>
        public uint? TotalItemCountOriginal => GetOriginalValue<uint?>(nameof(TotalItemCount));

        /// <summary>
        /// Gets a value indicating whether this instance is TotalItemCount changed.
        /// </summary>
        public bool TotalItemCountIsChanged => GetIsChanged(nameof(TotalItemCount));

        /// <summary>
        /// Gets or sets the total taxable amount.
        /// </summary>
        /// <value>
        /// The total taxable amount.
        /// </value>
        public decimal? TotalTaxableAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of TotalTaxableAmount.
        /// </summary>
        public decimal? TotalTaxableAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalTaxableAmount));

        /// <summary>
        /// Gets a value indicating whether this instance is TotalTaxableAmount changed.
        /// </summary>
        public bool TotalTaxableAmountIsChanged => GetIsChanged(nameof(TotalTaxableAmount));

        /// <summary>
        /// Gets or sets the total tax amount.
        /// </summary>
        /// <value>
        /// The total tax amount.
        /// </value>
        public decimal? TotalTaxAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of TotalTaxAmount.
        /// </summary>
        public decimal? TotalTaxAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalTaxAmount));

        /// <summary>
        /// Gets a value indicating whether this instance is TotalTaxAmount changed.
        /// </summary>
        public bool TotalTaxAmountIsChanged => GetIsChanged(nameof(TotalTaxAmount));

        /// <summary>
        /// Gets or sets the total amount.
        /// </summary>
        /// <value>
        /// The total amount.
        /// </value>
        public decimal? TotalAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of TotalAmount.
        /// </summary>
        public decimal? TotalAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalAmount));

        /// <summary>
        /// Gets a value indicating whether this instance is TotalAmount changed.
        /// </summary>
        public bool TotalAmountIsChanged => GetIsChanged(nameof(TotalAmount));

        /// <summary>
        /// Gets or sets the remark.
        /// </summary>
        /// <value>
        /// The remark.
        /// </value>
        public string Remark
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Remark.
        /// </summary>
        public string RemarkOriginal => GetOriginalValue<string>(nameof(Remark));

        /// <summary>
        /// Gets a value indicating whether this instance is Remark changed.
        /// </summary>
        public bool RemarkIsChanged => GetIsChanged(nameof(Remark));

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
        /// Gets the original value of RegistrantId.
        /// </summary>
        public string RegistrantIdOriginal => GetOriginalValue<string>(nameof(RegistrantId));

        /// <summary>
        /// Gets a value indicating whether this instance is RegistrantId changed.
        /// </summary>
        public bool RegistrantIdIsChanged => GetIsChanged(nameof(RegistrantId));

        /// <summary>
        /// Gets or sets the name of the registrant.
        /// </summary>
        /// <value>
        /// The name of the registrant.
        /// </value>
        public string RegistrantName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of RegistrantName.
        /// </summary>
        public string RegistrantNameOriginal => GetOriginalValue<string>(nameof(RegistrantName));

        /// <summary>
        /// Gets a value indicating whether this instance is RegistrantName changed.
        /// </summary>
        public bool RegistrantNameIsChanged => GetIsChanged(nameof(RegistrantName));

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
        /// Gets the original value of ModifierName.
        /// </summary>
        public string ModifierNameOriginal => GetOriginalValue<string>(nameof(ModifierName));

        /// <summary>
        /// Gets a value indicating whether this instance is ModifierName changed.
        /// </summary>
        public bool ModifierNameIsChanged => GetIsChanged(nameof(ModifierName));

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
        /// Gets the original value of ModifierId.
        /// </summary>
        public string ModifierIdOriginal => GetOriginalValue<string>(nameof(ModifierId));

        /// <summary>
        /// Gets a value indicating whether this instance is ModifierId changed.
        /// </summary>
        public bool ModifierIdIsChanged => GetIsChanged(nameof(ModifierId));

        /// <summary>
        /// Recalculates the total values.
        /// </summary>
        internal void RecalcTotalValues()
        {
            // This is a re-entry guard. A call made while a recalculation is already running
            // returns at once instead of starting another pass, for example if assigning one of
            // the totals below leads back into this method.
            if (this.recalcInProgress) return;
            this.recalcInProgress = true;
            // List.Count is an int that is never negative, so the cast to uint keeps its value
            // unchanged.
            TotalItemCount = (uint)ItemList.Count;
            // Sum over an empty list gives 0, not null. After this runs, all three amount totals
            // hold a value, so their "required" checks in Validate pass even with no items.
            // Example: item taxable amounts 100.00 and 250.50 give a TotalTaxableAmount of 350.50.
            TotalTaxableAmount = ItemList.Sum(i => i.TaxableAmount);
            TotalTaxAmount = ItemList.Sum(i => i.TaxAmount);
            TotalAmount = ItemList.Sum(i => i.TotalAmount);
            // The flag is cleared only after all four totals are written. Nested calls made during
            // any of the assignments above are therefore ignored rather than re-summing a
            // half-updated set.
            this.recalcInProgress = false;
        }

        /// <summary>
        /// Validates the specified context.
        /// </summary>
        /// <param name="validationContext">The validation context.</param>
        /// <returns></returns>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Results are produced lazily with yield. Nothing is checked until the caller
            // enumerates, and messages come out in field order. IsNullOrEmpty treats a
            // whitespace-only value as present. CustomerTin, CustomerName, CustomerBranchOfficeId
            // and Remark are never checked, so they may be left empty.
            if (string.IsNullOrEmpty(this.Tin))
            {
                yield return new ValidationResult($"Tin is required", new[] { nameof(this.Tin) });
            }
            else if (this.Tin.Length != 9)
            {
                // The length test is reached only when a value exists, so a missing TIN yields one
                // message, not two. Length counts characters: "123456789" passes and "12345678"
                // fails.
                yield return new ValidationResult($"Please enter a valid TIN that is 9 digits long", new[] { nameof(this.Tin) });
            }
            if (string.IsNullOrEmpty(this.BranchId))
            {
                yield return new ValidationResult($"BranchId is required", new[] { nameof(this.BranchId) });
            }
            else if (this.BranchId.Length != 2)
            {
                // This follows the same pattern as Tin. BranchId must be exactly 2 characters once
                // present, so "01" passes and "1" or "001" fails.
                yield return new ValidationResult($"Please enter a valid BranchId that is 2 digits long", new[] { nameof(this.BranchId) });
            }
            // Only presence is checked here. Any long value, including 0 or a negative number,
            // passes.
            if (!this.StoredAndReleasedNumber.HasValue)
            {
                yield return new ValidationResult($"StoredAndReleasedNumber is required", new[] { nameof(this.StoredAndReleasedNumber) });
            }
            if (!this.OriginalStoredAndReleasedNumber.HasValue)
            {
                yield return new ValidationResult($"OriginalStoredAndReleasedNumber is required", new[] { nameof(this.OriginalStoredAndReleasedNumber) });
            }
            // The value-object fields count as missing only when the reference is null. Whatever
            // object is set is accepted.
            if (this.RegistrationType == null)
            {
                yield return new ValidationResult($"RegistrationType is required", new[] { nameof(this.RegistrationType) });
            }
            if (this.StoredAndReleasedType == null)
            {
                yield return new ValidationResult($"StoredAndReleasedType is required", new[] { nameof(this.StoredAndReleasedType) });
            }
            if (!this.OccurredDate.HasValue)
            {
                yield return new ValidationResult($"OccurredDate is required", new[] { nameof(this.OccurredDate) });
            }
            // The item count and the three amount totals are normally filled by RecalcTotalValues.
            // They are null here only if it has not run and nothing else assigned them.
            if (!this.TotalItemCount.HasValue)
            {
                yield return new ValidationResult($"TotalItemCount is required", new[] { nameof(this.TotalItemCount) });
            }
            if (!this.TotalTaxableAmount.HasValue)
            {
                yield return new ValidationResult($"TotalTaxableAmount is required", new[] { nameof(this.TotalTaxableAmount) });
            }
            if (!this.TotalTaxAmount.HasValue)
            {
                yield return new ValidationResult($"TotalTaxAmount is required", new[] { nameof(this.TotalTaxAmount) });
            }
            if (!this.TotalAmount.HasValue)
            {
                yield return new ValidationResult($"TotalAmount is required", new[] { nameof(this.TotalAmount) });
            }
            // The modifier and registrant fields are required for stock movements. The branch user
            // and insurer wrappers declare the same fields but do not require them.
            if (string.IsNullOrEmpty(this.ModifierName))
            {
                yield return new ValidationResult($"ModifierName is required", new[] { nameof(this.ModifierName) });
            }
            if (string.IsNullOrEmpty(this.ModifierId))
            {
                yield return new ValidationResult($"ModifierId is required", new[] { nameof(this.ModifierId) });
            }
            if (string.IsNullOrEmpty(this.RegistrantName))
            {
                yield return new ValidationResult($"RegistrantName is required", new[] { nameof(this.RegistrantName) });
            }
            if (string.IsNullOrEmpty(this.RegistrantId))
            {
                yield return new ValidationResult($"RegistrantId is required", new[] { nameof(this.RegistrantId) });
            }
        }
    }
}
