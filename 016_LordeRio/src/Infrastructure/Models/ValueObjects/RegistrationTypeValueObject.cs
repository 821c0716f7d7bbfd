/*
 * Wraps a RegistrationType coded by its number. Manual is built once when the class is first used,
 * while Create returns a fresh instance on each call, so compare instances with equality, not by
 * reference.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A RegistrationType as the controller codes it.</summary>
    public class RegistrationTypeValueObject : EnumValueObject<RegistrationTypeValueObject, RegistrationType>
    {
        private RegistrationTypeValueObject(RegistrationType value) : base(value)
        {
        }

        public static readonly RegistrationTypeValueObject Manual = Create(RegistrationType.Manual);

        public static RegistrationTypeValueObject Create(RegistrationType value)
        {
            return new RegistrationTypeValueObject(value);
        }
    }
}
