using System;
using LordeRio.Infrastructure.Models.Common;
using LordeRio.Utils.StaticExtensions.Base.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>
    /// A value of a code enum as the controller codes it: by default its number, e.g. "2", which
    /// Enum.TryParse reads back; any number is taken, named or not.
    /// </summary>
    public abstract class EnumValueObject<T, TEnum> : ValueObject<T>
        where T : EnumValueObject<T, TEnum>
        where TEnum : struct, Enum
    {
        protected readonly TEnum Value;

        protected EnumValueObject(TEnum value)
        {
            Value = value;
        }

        public virtual string Code => Convert.ToInt32(Value).ToString();

        public string Description => Value.GetDescription();

        protected override bool EqualsCore(T other)
        {
            return Value.Equals(other.Value);
        }

        protected override int GetHashCodeCore()
        {
            return Value.GetHashCode();
        }
    }
}
