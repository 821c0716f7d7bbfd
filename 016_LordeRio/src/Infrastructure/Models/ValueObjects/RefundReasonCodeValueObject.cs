/*
 * Wraps a RefundReasonType and sends its number as Code, so 1 becomes "1". Description comes from
 * the enum's GetDescription, and Create is the only way to build one.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A RefundReasonType as the controller codes it.</summary>
    public class RefundReasonCodeValueObject : EnumValueObject<RefundReasonCodeValueObject, RefundReasonType>
    {
        private RefundReasonCodeValueObject(RefundReasonType value) : base(value)
        {
        }

        public static RefundReasonCodeValueObject Create(RefundReasonType value)
        {
            return new RefundReasonCodeValueObject(value);
        }
    }
}
