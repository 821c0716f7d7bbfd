/*
 * Wraps a PackagingUnitCode and overrides Code to send its name instead of its number, so member
 * NT gives "NT". A value that names no member falls back to its digits, as Enum.ToString does.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A PackagingUnitCode as the controller codes it: its name, e.g. "NT".</summary>
    public class PackagingUnitCodeValueObject : EnumValueObject<PackagingUnitCodeValueObject, PackagingUnitCode>
    {
        private PackagingUnitCodeValueObject(PackagingUnitCode value) : base(value)
        {
        }

        public override string Code => Value.ToString();

        public static PackagingUnitCodeValueObject Create(PackagingUnitCode value)
        {
            return new PackagingUnitCodeValueObject(value);
        }
    }
}
