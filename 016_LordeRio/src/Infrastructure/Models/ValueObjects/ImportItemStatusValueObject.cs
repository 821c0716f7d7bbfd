/*
 * Wraps an ImportItemStatus whose base Code is its number, so a member valued 3 becomes "3". The
 * constructor is private, so instances come only from Create or the shared Approved.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A ImportItemStatus as the controller codes it.</summary>
    public class ImportItemStatusValueObject : EnumValueObject<ImportItemStatusValueObject, ImportItemStatus>
    {
        private ImportItemStatusValueObject(ImportItemStatus value) : base(value)
        {
        }

        public static readonly ImportItemStatusValueObject Approved = Create(ImportItemStatus.Approved);

        public static ImportItemStatusValueObject Create(ImportItemStatus value)
        {
            return new ImportItemStatusValueObject(value);
        }
    }
}
