/*
 * Wraps a NewSaleItemInfoRW sale line for editing, reading and writing each model value through
 * the base ModelWrapper's GetValue and SetValue, with Original and IsChanged accessors for each
 * stored value. The setters for Quantity, UnitPrice, DiscountRate and TaxationType store the new
 * value and then call Recalc. Recalc announces the two computed amounts and rewrites
 * TaxableAmount, TaxAmount and TotalAmount from them. SupplyAmount and DiscountAmount keep no
 * stored value and are worked out on every read. Validate yields one ValidationResult for each
 * required field that is missing, tagged with that property's name.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.NewSale;

namespace LordeRio.Models.Wrapper.NewSale
{
    public class NewSaleItemInfoRWWrapper : ModelWrapper<NewSaleItemInfoRW>
    {
        public NewSaleItemInfoRWWrapper(NewSaleItemInfoRW model) : base(model)
        {
        }

        public uint? ItemSequenceNumber
        {
            get => GetValue<uint?>();
            set => SetValue(value);
        }

        public uint? ItemSequenceNumberOriginal => GetOriginalValue<uint?>();
        public bool ItemSequenceNumberIsChanged => GetIsChanged(nameof(ItemSequenceNumber));

        public string ItemCode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemCodeOriginal => GetOriginalValue<string>();
        public bool ItemCodeIsChanged => GetIsChanged(nameof(ItemCode));

        public string ItemClassificationCode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemClassificationCodeOriginal => GetOriginalValue<string>();
        public bool ItemClassificationCodeIsChanged => GetIsChanged(nameof(ItemClassificationCode));

        public string ItemName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string ItemNameOriginal => GetOriginalValue<string>();
        public bool ItemNameIsChanged => GetIsChanged(nameof(ItemName));

        public string Barcode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string BarcodeOriginal => GetOriginalValue<string>();
        public bool BarcodeIsChanged => GetIsChanged(nameof(Barcode));

        public LordeRio.Infrastructure.Models.ValueObjects.PackagingUnitCodeValueObject PackagingUnit
        {
            get => GetValue<LordeRio.Infrastructure.Models.ValueObjects.PackagingUnitCodeValueObject>();
            set => SetValue(value);
        }

        public LordeRio.Infrastructure.Models.ValueObjects.PackagingUnitCodeValueObject PackagingUnitOriginal => GetOriginalValue<LordeRio.Infrastructure.Models.ValueObjects.PackagingUnitCodeValueObject>();
        public bool PackagingUnitIsChanged => GetIsChanged(nameof(PackagingUnit));

        public decimal? Package
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? PackageOriginal => GetOriginalValue<decimal?>();
        public bool PackageIsChanged => GetIsChanged(nameof(Package));

        public LordeRio.Infrastructure.Models.ValueObjects.UnitOfQuantityCodeValueObject QuantityUnit
        {
            get => GetValue<LordeRio.Infrastructure.Models.ValueObjects.UnitOfQuantityCodeValueObject>();
            set => SetValue(value);
        }

        public LordeRio.Infrastructure.Models.ValueObjects.UnitOfQuantityCodeValueObject QuantityUnitOriginal => GetOriginalValue<LordeRio.Infrastructure.Models.ValueObjects.UnitOfQuantityCodeValueObject>();
        public bool QuantityUnitIsChanged => GetIsChanged(nameof(QuantityUnit));

        /// <summary>
        /// The value is stored before Recalc runs so the derived amounts use the new quantity;
        /// Recalc runs on every assignment, even one that repeats the current value.
        /// </summary>
        public decimal? Quantity
        {
            get => GetValue<decimal?>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public decimal? QuantityOriginal => GetOriginalValue<decimal?>();
        public bool QuantityIsChanged => GetIsChanged(nameof(Quantity));

        /// <summary>
        /// Follows the same store-then-Recalc order as Quantity, because the unit price feeds
        /// SupplyAmount and so every amount after it.
        /// </summary>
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
        public bool UnitPriceIsChanged => GetIsChanged(nameof(UnitPrice));

        /// <summary>
        /// Worked out on each read and never stored. Lifted decimal multiplication makes it null
        /// when Quantity or UnitPrice is null. Quantity 3 and UnitPrice 100 give 300.
        /// </summary>
        public decimal? SupplyAmount => Quantity * UnitPrice;

        /// <summary>
        /// DiscountRate is read as a percentage: DiscountAmount divides it by 100 rather than
        /// applying it as a fraction.
        /// </summary>
        public decimal? DiscountRate
        {
            get => GetValue<decimal?>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public decimal? DiscountRateOriginal => GetOriginalValue<decimal?>();
        public bool DiscountRateIsChanged => GetIsChanged(nameof(DiscountRate));

        /// <summary>
        /// Works from SupplyAmount, so it changes whenever Quantity or UnitPrice changes.
        /// SupplyAmount 300 with DiscountRate 10 gives 300 * 10 / 100 = 30. It is null when either
        /// operand is null.
        /// </summary>
        public decimal? DiscountAmount => SupplyAmount * DiscountRate / 100;

        public string InsuranceCompanyCode
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string InsuranceCompanyCodeOriginal => GetOriginalValue<string>();
        public bool InsuranceCompanyCodeIsChanged => GetIsChanged(nameof(InsuranceCompanyCode));

        public string InsuranceCompanyName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string InsuranceCompanyNameOriginal => GetOriginalValue<string>();
        public bool InsuranceCompanyNameIsChanged => GetIsChanged(nameof(InsuranceCompanyName));

        /// <summary>
        /// Recalc never touches the insurance values, so changing them leaves the taxable, tax and
        /// total amounts as they were.
        /// </summary>
        public int? InsuranceRate
        {
            get => GetValue<int?>();
            set => SetValue(value);
        }

        public int? InsuranceRateOriginal => GetOriginalValue<int?>();
        public bool InsuranceRateIsChanged => GetIsChanged(nameof(InsuranceRate));

        public decimal? InsuranceAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? InsuranceAmountOriginal => GetOriginalValue<decimal?>();
        public bool InsuranceAmountIsChanged => GetIsChanged(nameof(InsuranceAmount));

        /// <summary>
        /// Also triggers Recalc because TaxAmount multiplies by this type's Rate, and a null type
        /// clears the tax.
        /// </summary>
        public LordeRio.Infrastructure.Models.ValueObjects.TaxTypeRWValueObject TaxationType
        {
            get => GetValue<LordeRio.Infrastructure.Models.ValueObjects.TaxTypeRWValueObject>();
            set
            {
                SetValue(value);
                Recalc();
            }
        }

        public LordeRio.Infrastructure.Models.ValueObjects.TaxTypeRWValueObject TaxationTypeOriginal => GetOriginalValue<LordeRio.Infrastructure.Models.ValueObjects.TaxTypeRWValueObject>();
        public bool TaxationTypeIsChanged => GetIsChanged(nameof(TaxationType));

        /// <summary>
        /// TaxableAmount, TaxAmount and TotalAmount can be set directly, but Recalc overwrites them
        /// the next time any of its four inputs changes.
        /// </summary>
        public decimal? TaxableAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountOriginal => GetOriginalValue<decimal?>();
        public bool TaxableAmountIsChanged => GetIsChanged(nameof(TaxableAmount));

        public decimal? TaxAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmountOriginal => GetOriginalValue<decimal?>();
        public bool TaxAmountIsChanged => GetIsChanged(nameof(TaxAmount));

        public decimal? TotalAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TotalAmountOriginal => GetOriginalValue<decimal?>();
        public bool TotalAmountIsChanged => GetIsChanged(nameof(TotalAmount));

        /// <summary>
        /// Brings the derived amounts back in line after a price, quantity, discount or tax-type
        /// change. It must run after SetValue so that it reads the new input.
        /// </summary>
        private void Recalc()
        {
            // SupplyAmount and DiscountAmount have no setters that could raise change notices, so
            // Recalc announces them here to make bound views read them again.
            OnPropertyChanged(nameof(SupplyAmount));
            OnPropertyChanged(nameof(DiscountAmount));
            // A null DiscountAmount counts as no discount, so with DiscountRate unset
            // TaxableAmount equals SupplyAmount; a null SupplyAmount still gives null. Example:
            // 300 - 30 = 270.
            TaxableAmount = SupplyAmount - (DiscountAmount ?? 0);
            // With no taxation type the tax is default, which is null for decimal?. Otherwise it
            // is TaxableAmount times the type's Rate, for example 270 × Rate.
            TaxAmount = TaxationType == null ? default : TaxableAmount * TaxationType.Rate;
            TotalAmount = TaxableAmount;
        }



        /// <summary>
        /// An iterator that checks every rule and does not stop at the first failure, so one call
        /// can report several fields. Strings count as missing when null or empty, so whitespace
        /// passes. ItemCode, Barcode, the insurance fields and the computed amounts are not
        /// checked.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate( ValidationContext validationContext )
        {
            if(!ItemSequenceNumber.HasValue) {
                yield return new ValidationResult("ItemSequenceNumber is required", new []{nameof(ItemSequenceNumber)});
            }
            
            if(string.IsNullOrEmpty(ItemClassificationCode)) {
                yield return new ValidationResult("ItemClassificationCode is required", new []{nameof(ItemClassificationCode)});
            }
            
            if(string.IsNullOrEmpty(ItemName)) {
                yield return new ValidationResult("ItemName is required", new []{nameof(ItemName)});
            }
            
            if(PackagingUnit == null) {
                yield return new ValidationResult("PackagingUnit is required", new []{nameof(PackagingUnit)});
            }
            
            if(!Package.HasValue) {
                yield return new ValidationResult("Package is required", new []{nameof(Package)});
            }
            
            if(QuantityUnit == null) {
                yield return new ValidationResult("QuantityUnit is required", new []{nameof(QuantityUnit)});
            }
            
            if(!Quantity.HasValue) {
                yield return new ValidationResult("Quantity is required", new []{nameof(Quantity)});
            }
            
            if(!UnitPrice.HasValue) {
                yield return new ValidationResult("UnitPrice is required", new []{nameof(UnitPrice)});
            }
            
            if(!DiscountRate.HasValue) {
                yield return new ValidationResult("DiscountRate is required", new []{nameof(DiscountRate)});
            }
            
            if(TaxationType == null) {
                yield return new ValidationResult("TaxationType is required", new []{nameof(TaxationType)});
            }
        }
    }
}
