/*
 * Wraps a TransactionType coded by its number and hashed by the wrapped member, so equal members
 * share a hash; instances come only from Create.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A TransactionType as the controller codes it.</summary>
    public class TransactionTypeValueObject : EnumValueObject<TransactionTypeValueObject, TransactionType>
    {
        private TransactionTypeValueObject(TransactionType value) : base(value)
        {
        }

        public static TransactionTypeValueObject Create(TransactionType value)
        {
            return new TransactionTypeValueObject(value);
        }
    }
}
