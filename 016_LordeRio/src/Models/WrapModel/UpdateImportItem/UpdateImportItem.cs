/*
 * Maps an import-item update DTO into a typed model. Identifiers, HS and classification codes and
 * modifier fields are copied, the declaration date text is parsed to a nullable date, and the
 * status code becomes an ImportItemStatusValueObject. A failed parse gives null for that property
 * rather than an error.
 */
using LordeRio.Infrastructure.Models.Enums;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Dto.UpdateImportItem;
using System;

namespace LordeRio.Models.WrapModel.UpdateImportItem
{
    public class UpdateImportItem
    {
        public UpdateImportItem(UpdateImportItemDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            TaskCode = dto.TaskCode;
            // Uses current-culture DateTime.TryParse; null or unparseable text leaves
            // DeclarationDate null.
            DeclarationDate = DateTime.TryParse(dto.DeclarationDate, out DateTime declarationDate) ? (DateTime?)declarationDate : null;
            ItemSequence = dto.ItemSequence;
            HSCode = dto.HSCode;
            ItemClassificationCode = dto.ItemClassificationCode;
            ItemCode = dto.ItemCode;
            // Enum.TryParse also accepts a numeric string even when no member has that value, so
            // such a code passes the parse and reaches Create. Only null or non-matching text
            // gives null.
            ImportItemStatus = Enum.TryParse(dto.ImportItemStatusCode, out ImportItemStatus importItemStatus) ? ImportItemStatusValueObject.Create(importItemStatus) : null;
            Remark = dto.Remark;
            ModifierName = dto.ModifierName;
            ModifierId = dto.ModifierId;
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public string TaskCode { get; set; }

        public DateTime? DeclarationDate { get; set; }

        public uint? ItemSequence { get; set; }

        public string HSCode { get; set; }

        public string ItemClassificationCode { get; set; }

        public string ItemCode { get; set; }

        public ImportItemStatusValueObject ImportItemStatus { get; set; }

        public string Remark { get; set; }

        public string ModifierName { get; set; }

        public string ModifierId { get; set; }
    }
}
