/*
 * Wraps a PaymentMethod that is sent by number through the base Code, so a member valued 2 gives
 * "2"; Create is the only way to build one.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A PaymentMethod as the controller codes it.</summary>
    public class PaymentMethodValueObject : EnumValueObject<PaymentMethodValueObject, PaymentMethod>
    {
        private PaymentMethodValueObject(PaymentMethod value) : base(value)
        {
        }

        public static PaymentMethodValueObject Create(PaymentMethod value)
        {
            return new PaymentMethodValueObject(value);
        }
    }
}
