/*
 * Wraps a purchase item model for editing, and exposes each editable field as a current value, an
 * original value and a changed flag through the base wrapper's helpers. Setting quantity, unit
 * price, discount rate or taxation type runs Recalc, which raises change notices for the computed
 * supply and discount amounts. Recalc then writes the taxable, tax and total amounts back through
 * their own setters. Validate reports which required fields are missing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Infrastructure.Models.Common;

using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.NewPurchase;

using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;

namespace LordeRio.ViewModels.Wrapper.NewPurchase
{
    /// <summary>
    /// Each item field follows the same pattern: the value is read and written through GetValue and
    /// SetValue, with a matching Original and IsChanged read-only property beside it.
    /// </summary>
    public class NewPurchaseItemInfoRWWrapper : ModelWrapper<NewPurchaseItemInfoRW>
    {
        #region Конструкторы
        public NewPurchaseItemInfoRWWrapper(NewPurchaseItemInfoRW model) : base(model) { }
        #endregion

        #region Свойства
        /// <summary>
        /// This is nullable, so a new item can start without a number; Validate reports it while it
        /// is null.
        /// </summary>
        public uint? ItemSequenceNumber
        {
            get { return GetValue<uint?>(); }
            set { SetValue(value); }
        }
        public uint? ItemSequenceNumberOriginal => GetOriginalValue<uint?>();

        public bool ItemSequenceNumberIsChanged => GetIsChanged();


        public string ItemCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string ItemCodeOriginal => GetOriginalValue<string>();

        public bool ItemCodeIsChanged => GetIsChanged();


        public string ItemClassificationCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string ItemClassificationCodeOriginal => GetOriginalValue<string>();

        public bool ItemClassificationCodeIsChanged => GetIsChanged();


        public string ItemName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string ItemNameOriginal => GetOriginalValue<string>();

        public bool ItemNameIsChanged => GetIsChanged();


        public string Barcode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string BarcodeOriginal => GetOriginalValue<string>();

        public bool BarcodeIsChanged => GetIsChanged();


        public string SupplierItemClassificationCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string SupplierItemClassificationCodeOriginal => GetOriginalValue<string>();

        public bool SupplierItemClassificationCodeIsChanged => GetIsChanged();


        public string SupplierItemCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string SupplierItemCodeOriginal => GetOriginalValue<string>();

        public bool SupplierItemCodeIsChanged => GetIsChanged();


        public string SupplierItemName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }
        public string SupplierItemNameOriginal => GetOriginalValue<string>();

        public bool SupplierItemNameIsChanged => GetIsChanged();


        public PackagingUnitCodeValueObject PackagingUnit
        {
            get { return GetValue<PackagingUnitCodeValueObject>(); }
            set { SetValue(value); }
        }
        public PackagingUnitCodeValueObject PackagingUnitOriginal => GetOriginalValue<PackagingUnitCodeValueObject>();

        public bool PackagingUnitIsChanged => GetIsChanged();


        public decimal? Package
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }
        public decimal? PackageOriginal => GetOriginalValue<decimal?>();

        public bool PackageIsChanged => GetIsChanged();


        public UnitOfQuantityCodeValueObject QuantityUnit
        {
            get { return GetValue<UnitOfQuantityCodeValueObject>(); }
            set { SetValue(value); }
        }
        public UnitOfQuantityCodeValueObject QuantityUnitOriginal => GetOriginalValue<UnitOfQuantityCodeValueObject>();

        public bool QuantityUnitIsChanged => GetIsChanged();


        /// <summary>
        /// SetValue must run before Recalc so that the recalculation reads the new quantity rather
        /// than the previous one.
        /// </summary>
        public decimal? Quantity
        {
            get { return GetValue<decimal?>(); }
            set
            {
                SetValue(value);
                Recalc();
            }
        }
        public decimal? QuantityOriginal => GetOriginalValue<decimal?>();

        public bool QuantityIsChanged => GetIsChanged();


        /// <summary>
        /// Same order as Quantity: store first, then recalculate, for example 10 × 450 gives a
        /// SupplyAmount of 4500.
        /// </summary>
        public decimal? UnitPrice
        {
            get { return GetValue<decimal?>(); }
            set
            {
                SetValue(value);
                Recalc();
            }
        }
        public decimal? UnitPriceOriginal => GetOriginalValue<decimal?>();

        public bool UnitPriceIsChanged => GetIsChanged();


        /// <summary>
        /// Computed on each read and never stored, so it has no Original, IsChanged or setter.
        /// Bindings learn of changes only through the notice raised in Recalc. If either operand is
        /// null, the lifted multiplication gives null.
        /// </summary>
        public decimal? SupplyAmount
        {
            get { return Quantity * UnitPrice; }
        }


        /// <summary>
        /// Changing the rate alters DiscountAmount and TaxableAmount, so it triggers Recalc like
        /// the price and quantity setters.
        /// </summary>
        public decimal? DiscountRate
        {
            get { return GetValue<decimal?>(); }
            set
            {
                SetValue(value);
                Recalc();
            }
        }
        public decimal? DiscountRateOriginal => GetOriginalValue<decimal?>();

        public bool DiscountRateIsChanged => GetIsChanged();


        /// <summary>
        /// DiscountRate is a percentage, for example 4500 × 10 / 100 = 450. The result is null if
        /// the supply amount or the rate is null.
        /// </summary>
        public decimal? DiscountAmount => SupplyAmount * DiscountRate / 100;


        /// <summary>
        /// A value written here directly is replaced the next time Quantity, UnitPrice,
        /// DiscountRate or TaxationType is set, because Recalc assigns it.
        /// </summary>
        public decimal? TaxableAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }
        public decimal? TaxableAmountOriginal => GetOriginalValue<decimal?>();

        public bool TaxableAmountIsChanged => GetIsChanged();


        /// <summary>
        /// Recalc reads this object's Rate, so setting it to null clears TaxAmount on the next
        /// recalculation.
        /// </summary>
        public TaxTypeRWValueObject TaxationType
        {
            get { return GetValue<TaxTypeRWValueObject>(); }
            set 
            {
                SetValue(value);
                Recalc();
            }
        }
        public TaxTypeRWValueObject TaxationTypeOriginal => GetOriginalValue<TaxTypeRWValueObject>();

        public bool TaxationTypeIsChanged => GetIsChanged();


        /// <summary>
        /// Filled by Recalc as TaxableAmount multiplied by the taxation type's Rate, with no
        /// division by 100, unlike DiscountRate.
        /// </summary>
        public decimal? TaxAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }
        public decimal? TaxAmountOriginal => GetOriginalValue<decimal?>();

        public bool TaxAmountIsChanged => GetIsChanged();


        /// <summary>
        /// Recalc assigns this the same value as TaxableAmount, while TaxAmount is kept as a
        /// separate field.
        /// </summary>
        public decimal? TotalAmount
        {
            get { return GetValue<decimal?>(); }
            set { SetValue(value); }
        }
        public decimal? TotalAmountOriginal => GetOriginalValue<decimal?>();

        public bool TotalAmountIsChanged => GetIsChanged();


        public DateTime? ItemExpiredDate
        {
            get { return GetValue<DateTime?>(); }
            set { SetValue(value); }
        }
        public DateTime? ItemExpiredDateOriginal => GetOriginalValue<DateTime?>();

        public bool ItemExpiredDateIsChanged => GetIsChanged();
        #endregion
        #region Методы
        /// <summary>
        /// The order matters: DiscountAmount reads SupplyAmount, and TaxAmount and TotalAmount read
        /// TaxableAmount, so TaxableAmount must be assigned first. Each assignment goes through
        /// SetValue, so the stored model and the change flags follow every recalculation.
        /// </summary>
        private void Recalc()
        {
            OnPropertyChanged("SupplyAmount");
            OnPropertyChanged("DiscountAmount");

            // A null discount counts as zero, for example 4500 − 450 = 4050, or 4500 when
            // DiscountRate is null. A null SupplyAmount still makes the result null.
            TaxableAmount = SupplyAmount - (DiscountAmount ?? 0);

            // Without a taxation type there is no rate to apply, so the tax is cleared rather than
            // left at a stale value.
            if (TaxationType == null)
                TaxAmount = null;
            else
                TaxAmount = TaxableAmount * TaxationType.Rate;

            TotalAmount = TaxableAmount;
        }

        /// <summary>
        /// This is an iterator, so the checks run lazily as the caller enumerates the results. It
        /// yields one result per missing field, each tied to that property's name. Barcode,
        /// ItemCode, the supplier fields, the computed amounts and ItemExpiredDate are not checked.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            if (ItemSequenceNumber == null)
                yield return new ValidationResult("ItemSequenceNumber is required",
                                                    new[] { nameof(ItemSequenceNumber) });

            // Text fields fail on both null and empty strings, while the remaining checks test
            // only for null.
            if (String.IsNullOrEmpty(ItemClassificationCode))
                yield return new ValidationResult("ItemClassificationCode is required",
                                                    new[] { nameof(ItemClassificationCode) });

            if (String.IsNullOrEmpty(ItemName))
                yield return new ValidationResult("ItemName is required",
                                                    new[] { nameof(ItemName) });

            // The value-object fields are required as objects, and their contents are not
            // inspected here.
            if (PackagingUnit == null)
                yield return new ValidationResult("PackagingUnit is required",
                                                    new[] { nameof(PackagingUnit) });
            if (Package == null)
                yield return new ValidationResult("Package is required",
                                                    new[] { nameof(Package) });
            if (QuantityUnit == null)
                yield return new ValidationResult("QuantityUnit is required",
                                                    new[] { nameof(QuantityUnit) });
            if (Quantity == null)
                yield return new ValidationResult("Quantity is required",
                                                    new[] { nameof(Quantity) });
            if (UnitPrice == null)
                yield return new ValidationResult("UnitPrice is required",
                                                    new[] { nameof(UnitPrice) });
            if (DiscountRate == null)
                yield return new ValidationResult("DiscountRate is required",
                                                    new[] { nameof(DiscountRate) });
            if (TaxationType  == null)
                yield return new ValidationResult("TaxationType is required",
                                                    new[] { nameof(TaxationType) });
        }
    }
        #endregion 
}
