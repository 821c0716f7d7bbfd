/*
 * Wraps a SalesReceiptType that the base Code sends as its number and that is compared by the
 * wrapped member. It has no prebuilt instances, so every one comes from Create.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A SalesReceiptType as the controller codes it.</summary>
    public class SalesReceiptTypeValueObject : EnumValueObject<SalesReceiptTypeValueObject, SalesReceiptType>
    {
        private SalesReceiptTypeValueObject(SalesReceiptType value) : base(value)
        {
        }

        public static SalesReceiptTypeValueObject Create(SalesReceiptType value)
        {
            return new SalesReceiptTypeValueObject(value);
        }
    }
}
