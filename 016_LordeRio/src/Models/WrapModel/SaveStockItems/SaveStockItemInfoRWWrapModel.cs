/*
 * Turns one stock-item DTO, whose codes and dates arrive as text, into a typed line model. Enum
 * codes become value objects, the expiry text becomes a nullable date, and numbers are copied
 * unchanged. Each failed conversion yields null for that property instead of an exception, so a
 * caller cannot tell a missing value from an unparseable one. The stock-items model builds one of
 * these for each entry in its item list.
 */
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto.SaveStockItems;
using System;

namespace LordeRio.Models.WrapModel.SaveStockItems
{
    public class SaveStockItemInfoRWWrapModel
    {
        public SaveStockItemInfoRWWrapModel(SaveStockItemInformationDto dto)
        {
            ItemSequence = dto.ItemSequence;
            ItemCode = dto.ItemCode;
            ItemClassificationCode = dto.ItemClassificationCode;
            ItemName = dto.ItemName;
            Barcode = dto.Barcode;
            // Enum.TryParse accepts a case-sensitive member name or any numeric string, and
            // returns false for null or unmatched text, which leaves PackagingUnit null.
            PackagingUnit = Enum.TryParse(dto.PackagingUnitCode, out PackagingUnitCode packagingUnit) ? PackagingUnitCodeValueObject.Create(packagingUnit) : null;
            PackageQuantity = dto.PackageQuantity;
            try
            {
                // A null or empty code skips Create entirely, and any exception thrown while
                // creating the value object is caught below and also leaves the property null.
                QuantityUnit = !string.IsNullOrEmpty(dto.QuantityUnitCode) ? UnitOfQuantityCodeValueObject.Create(dto.QuantityUnitCode) : null;
            }
            catch(Exception)
            {
                QuantityUnit = null;
            }
            UnitQuantity = dto.UnitQuantity;
            // Parsed with the current culture's date rules, so the same text can succeed on one
            // machine and fail on another; failure gives null.
            ItemExpiredDate = DateTime.TryParse(dto.ItemExpiredDate, out DateTime itemExpiredDate) ? (DateTime?)itemExpiredDate : null;
            UnitPrice = dto.UnitPrice;
            SupplyAmount = dto.SupplyAmount;
            DiscountAmount = dto.DiscountAmount;
            TaxableAmount = dto.TaxableAmount;
            TaxationType = Enum.TryParse(dto.TaxationTypeCode, out TaxTypeRW taxationType) ? TaxTypeRWValueObject.Create(taxationType) : null;
            TaxAmount = dto.TaxAmount;
            TotalAmount = dto.TotalAmount;
        }

        public uint? ItemSequence { get; set; }

        public string ItemCode { get; set; }

        public string ItemClassificationCode { get; set; }

        public string ItemName { get; set; }

        public string Barcode { get; set; }

        public PackagingUnitCodeValueObject PackagingUnit { get; set; }

        public decimal? PackageQuantity { get; set; }

        public UnitOfQuantityCodeValueObject QuantityUnit { get; set; }

        public decimal? UnitQuantity { get; set; }

        public DateTime? ItemExpiredDate { get; set; }

        public decimal? UnitPrice { get; set; }

        public decimal? SupplyAmount { get; set; }

        public decimal? DiscountAmount { get; set; }

        public decimal? TaxableAmount { get; set; }

        public TaxTypeRWValueObject TaxationType { get; set; }

        public decimal? TaxAmount { get; set; }

        public decimal? TotalAmount { get; set; }
    }
}
