/*
 * Wraps a TransactionProgress whose Code is Convert.ToInt32 of the member, written as a string.
 * Any numeric value, named or not, therefore gets a code, and Create is the only way to build one.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A TransactionProgress as the controller codes it.</summary>
    public class TransactionProgressValueObject : EnumValueObject<TransactionProgressValueObject, TransactionProgress>
    {
        private TransactionProgressValueObject(TransactionProgress value) : base(value)
        {
        }

        public static TransactionProgressValueObject Create(TransactionProgress value)
        {
            return new TransactionProgressValueObject(value);
        }
    }
}
