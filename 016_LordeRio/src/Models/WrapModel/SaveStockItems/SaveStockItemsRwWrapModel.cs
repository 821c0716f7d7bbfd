/*
 * Converts a stock in/out save DTO, made of a header plus item lines, into a typed model.
 * Registration and in/out type codes become value objects, the occurred date is parsed, and totals
 * and audit fields are copied. Each item DTO is wrapped through the item model's constructor,
 * keeping the original order. A failed code or date parse leaves the matching property null.
 */
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto.SaveStockItems;
using System;
using System.Collections.Generic;
using System.Linq;

namespace LordeRio.Models.WrapModel.SaveStockItems
{
    public class SaveStockItemsRWWrapModel
    {
        public SaveStockItemsRWWrapModel(SaveStockItemsDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            StoredAndReleasedNumber = dto.StoredAndReleasedNumber;
            // Enum.TryParse returns false for null or for text that matches no member name or
            // number, which gives a null RegistrationType rather than an error.
            RegistrationType = Enum.TryParse(dto.RegistrationTypeCode, out RegistrationType registrationType) ? RegistrationTypeValueObject.Create(registrationType) : null;
            CustomerTin = dto.CustomerTin;
            CustomerName = dto.CustomerName;
            CustomerBranchOfficeId = dto.CustomerBranchOfficeId;
            StoredAndReleasedType = Enum.TryParse(dto.StoredAndReleasedTypeCode, out StockInOutType storedAndReleasedType) ? StockInOutTypeValueObject.Create(storedAndReleasedType) : null;
            // Parsed with the current culture; null or unparseable text yields a null
            // OccurredDate.
            OccurredDate = DateTime.TryParse(dto.OccurredDate, out DateTime occurredDate) ? (DateTime?)occurredDate : null;
            TotalItemCount = dto.TotalItemCount;
            TotalTaxableAmount = dto.TotalTaxableAmount;
            TotalTaxAmount = dto.TotalTaxAmount;
            TotalAmount = dto.TotalAmount;
            Remark = dto.Remark;
            RegistrantId = dto.RegistrantId;
            RegistrantName = dto.RegistrantName;
            ModifierId = dto.ModifierId;
            ModifierName = dto.ModifierName;
            // Select over a null ItemList throws ArgumentNullException, so the DTO must carry a
            // list, even an empty one; an empty list gives an empty ItemList.
            ItemList = dto.ItemList.Select(i => new SaveStockItemInfoRWWrapModel(i)).ToList();
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public long? StoredAndReleasedNumber { get; set; }

        /// <summary>
        /// The constructor does not set this, so it stays null until a caller assigns it.
        /// </summary>
        public long? OriginalStoredAndReleasedNumber { get; set; }

        public RegistrationTypeValueObject RegistrationType { get; set; }

        public string CustomerTin { get; set; }

        public string CustomerName { get; set; }

        public string CustomerBranchOfficeId { get; set; }

        public StockInOutTypeValueObject StoredAndReleasedType { get; set; }

        public DateTime? OccurredDate { get; set; }

        public uint? TotalItemCount { get; set; }

        public decimal? TotalTaxableAmount { get; set; }

        public decimal? TotalTaxAmount { get; set; }

        public decimal? TotalAmount { get; set; }

        public string Remark { get; set; }

        public string RegistrantId { get; set; }

        public string RegistrantName { get; set; }

        public string ModifierName { get; set; }

        public string ModifierId { get; set; }

        public List<SaveStockItemInfoRWWrapModel> ItemList { get; set; }
    }
}
