/*
 * Wraps a PurchaseReceiptType coded by its number. Each Create call builds a new instance, and the
 * base EqualsCore judges two instances equal when they hold the same member.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A PurchaseReceiptType as the controller codes it.</summary>
    public class PurchaseReceiptTypeValueObject : EnumValueObject<PurchaseReceiptTypeValueObject, PurchaseReceiptType>
    {
        private PurchaseReceiptTypeValueObject(PurchaseReceiptType value) : base(value)
        {
        }

        public static PurchaseReceiptTypeValueObject Create(PurchaseReceiptType value)
        {
            return new PurchaseReceiptTypeValueObject(value);
        }
    }
}
