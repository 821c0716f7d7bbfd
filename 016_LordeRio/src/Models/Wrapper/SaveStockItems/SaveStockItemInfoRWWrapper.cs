/*
 * Wraps a stock-item line model so each field can be edited, compared with its original value and
 * checked for changes through the ModelWrapper base class. Setting the quantity, unit price or
 * taxation type recalculates the money fields that depend on them. Validate reports every required
 * field that is still empty.
 */
namespace LordeRio.Models.Wrapper.SaveStockItems
{
    using LordeRio.Infrastructure.Models.ValueObjects;
    using LordeRio.Models.Common;
    using LordeRio.Models.WrapModel.SaveStockItems;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations;

    /// <summary>
    /// Every editable field here follows the same triple: a read/write property, a read-only
    /// Original value and an IsChanged flag. Each accessor passes no field name of its own, so
    /// renaming a property also changes which stored value it maps to.
    /// </summary>
    public class SaveStockItemInfoRWWrapper : ModelWrapper<SaveStockItemInfoRWWrapModel>
    {
        public SaveStockItemInfoRWWrapper(SaveStockItemInfoRWWrapModel model) : base(model) { }

        public uint? ItemSequence
        {
            get => GetValue<uint?>();
            set => SetValue(value);
        }

        /// <summary>
        /// Reads the value the field had in the wrapped model before any edits, so changes can be
        /// compared with it or reverted.
        /// </summary>
        public uint? ItemSequenceOriginal => GetOriginalValue<uint?>();

        /// <summary>
        /// True when the current value differs from the original as tracked by the base class.
        /// </summary>
        public bool ItemSequenceIsChanged => GetIsChanged();

        public string ItemCode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemCodeOriginal => GetOriginalValue<string>();

        public bool ItemCodeIsChanged => GetIsChanged();

        public string ItemClassificationCode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemClassificationCodeOriginal => GetOriginalValue<string>();

        public bool ItemClassificationCodeIsChanged => GetIsChanged();

        public string ItemName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemNameOriginal => GetOriginalValue<string>();

        public bool ItemNameIsChanged => GetIsChanged();

        public string Barcode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string BarcodeOriginal => GetOriginalValue<string>();

        public bool BarcodeIsChanged => GetIsChanged();

        public PackagingUnitCodeValueObject PackagingUnit
        {
            get => GetValue<PackagingUnitCodeValueObject>();
            set => SetValue(value);
        }

        public PackagingUnitCodeValueObject PackagingUnitOriginal => GetOriginalValue<PackagingUnitCodeValueObject>();

        public bool PackagingUnitIsChanged => GetIsChanged();

        public decimal? PackageQuantity
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? PackageQuantityOriginal => GetOriginalValue<decimal?>();

        public bool PackageQuantityIsChanged => GetIsChanged();

        public UnitOfQuantityCodeValueObject QuantityUnit
        {
            get => GetValue<UnitOfQuantityCodeValueObject>();
            set => SetValue(value);
        }

        public UnitOfQuantityCodeValueObject QuantityUnitOriginal => GetOriginalValue<UnitOfQuantityCodeValueObject>();

        public bool QuantityUnitIsChanged => GetIsChanged();

        /// <summary>
        /// Unlike most setters here, this one also calls Recalc, so the supply, taxable, tax and
        /// total amounts stay in step whenever the quantity changes.
        /// </summary>
        public decimal? UnitQuantity {
            get => GetValue<decimal?>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public decimal? UnitQuantityOriginal => GetOriginalValue<decimal?>();

        public bool UnitQuantityIsChanged => GetIsChanged();

        public DateTime? ItemExpiredDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? ItemExpiredDateOriginal => GetOriginalValue<DateTime?>();

        public bool ItemExpiredDateIsChanged => GetIsChanged();

        public decimal? UnitPrice
        {
            get => GetValue<decimal?>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public decimal? UnitPriceOriginal => GetOriginalValue<decimal?>();

        public bool UnitPriceIsChanged => GetIsChanged();

        /// <summary>
        /// Computed on each read and not stored, so it has no Original or IsChanged pair. It is
        /// null whenever either operand is null, for example a price set before any quantity.
        /// </summary>
        public decimal? SupplyAmount => UnitQuantity * UnitPrice;

        /// <summary>
        /// Nothing in Recalc reads this value, so a discount entered here does not change the
        /// taxable, tax or total amounts.
        /// </summary>
        public decimal? DiscountAmount 
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? DiscountAmountOriginal => GetOriginalValue<decimal?>();

        public bool DiscountAmountIsChanged => GetIsChanged();

        public decimal? TaxableAmount 
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountOriginal => GetOriginalValue<decimal?>();

        public bool TaxableAmountIsChanged => GetIsChanged();

        /// <summary>
        /// Changing the tax type can change the rate, so the amounts are recalculated just as for
        /// quantity and price.
        /// </summary>
        public TaxTypeRWValueObject TaxationType
        {
            get => GetValue<TaxTypeRWValueObject>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public TaxTypeRWValueObject TaxationTypeOriginal => GetOriginalValue<TaxTypeRWValueObject>();

        public bool TaxationTypeIsChanged => GetIsChanged();

        public decimal? TaxAmount 
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmountOriginal => GetOriginalValue<decimal?>();

        public bool TaxAmountIsChanged => GetIsChanged();

        public decimal? TotalAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TotalAmountOriginal => GetOriginalValue<decimal?>();

        public bool TotalAmountIsChanged => GetIsChanged();

        /// <summary>
        /// Derives the dependent amounts from SupplyAmount. For example, with UnitQuantity 4,
        /// UnitPrice 25 and a Rate of 0.18, SupplyAmount is 100, TaxableAmount is 100, TaxAmount is
        /// 18 and TotalAmount is 100.
        /// </summary>
        private void Recalc()
        {
            // SupplyAmount has no setter, so nothing else raises its change notification and bound
            // views would show a stale value without this call.
            OnPropertyChanged(nameof(SupplyAmount));
            OnPropertyChanged(nameof(DiscountAmount));
            // Must run before the tax line below, which multiplies TaxableAmount.
            TaxableAmount = SupplyAmount;
            // With no tax type selected, the tax is cleared to null instead of keeping a value
            // from an earlier rate.
            TaxAmount = TaxationType == null ? (decimal?)null : (TaxableAmount * TaxationType.Rate);
            // Total is set straight from the supply amount, so it holds the same value as
            // TaxableAmount after every recalculation.
            TotalAmount = SupplyAmount;
        }

        /// <summary>
        /// Runs lazily as an iterator and yields one result per missing field, each tagged with
        /// that member's name. ItemCode, Barcode and ItemExpiredDate are not checked, so they may
        /// be left empty.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            if (!ItemSequence.HasValue)
                yield return new ValidationResult("ItemSequence is required", new[] { nameof(ItemSequence) });
            if (string.IsNullOrEmpty(ItemClassificationCode))
                yield return new ValidationResult("ItemClassificationCode is required", new[] { nameof(ItemClassificationCode) });
            if (string.IsNullOrEmpty(ItemName))
                yield return new ValidationResult("ItemName is required", new[] { nameof(ItemName) });
            if (PackagingUnit == null)
                yield return new ValidationResult("PackagingUnit is required", new[] { nameof(PackagingUnit) });
            if (!PackageQuantity.HasValue)
                yield return new ValidationResult("PackageQuantity is required", new[] { nameof(PackageQuantity) });
            if (QuantityUnit == null)
                yield return new ValidationResult("QuantityUnit is required", new[] { nameof(QuantityUnit) });
            if (!UnitQuantity.HasValue)
                yield return new ValidationResult("UnitQuantity is required", new[] { nameof(UnitQuantity) });
            if (!UnitPrice.HasValue)
                yield return new ValidationResult("UnitPrice is required", new[] { nameof(UnitPrice) });
            // Because SupplyAmount is derived, this fails whenever UnitQuantity or UnitPrice is
            // missing. A single missing price therefore produces two results.
            if (!SupplyAmount.HasValue)
                yield return new ValidationResult("SupplyAmount is required", new[] { nameof(SupplyAmount) });
            if (!DiscountAmount.HasValue)
                yield return new ValidationResult("DiscountAmount is required", new[] { nameof(DiscountAmount) });
            if (!TaxableAmount.HasValue)
                yield return new ValidationResult("TaxableAmount is required", new[] { nameof(TaxableAmount) });
            if (TaxationType == null)
                yield return new ValidationResult("TaxationType is required", new[] { nameof(TaxationType) });
            if (!TaxAmount.HasValue)
                yield return new ValidationResult("TaxAmount is required", new[] { nameof(TaxAmount) });
            if (!TotalAmount.HasValue)
                yield return new ValidationResult("TotalAmount is required", new[] { nameof(TotalAmount) });
        }
    }
}
