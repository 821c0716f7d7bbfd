/*
 * Copies a stock-master save DTO into a model of the same shape: tax ID, branch, item code,
 * nullable remaining quantity, and the registrant and modifier names and IDs, with no conversion
 * of any value.
 */
using LordeRio.Models.Dto.SaveStockMaster;

namespace LordeRio.Models.WrapModel.SaveStockMaster
{
    public class SaveStockMasterWrapModel
    {
        public SaveStockMasterWrapModel(SaveStockMasterDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            ItemCode = dto.ItemCode;
            RemainQuantity = dto.RemainQuantity;
            RegistrantName = dto.RegistrantName;
            RegistrantId = dto.RegistrantId;
            ModifierName = dto.ModifierName;
            ModifierId = dto.ModifierId;
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public string ItemCode { get; set; }

        /// <summary>
        /// Nullable, so a missing quantity passes through as null rather than zero.
        /// </summary>
        public decimal? RemainQuantity { get; set; }

        public string RegistrantId { get; set; }

        public string RegistrantName { get; set; }
        public string ModifierName { get; set; }
        public string ModifierId { get; set; }
    }
}
