/*
 * Reads an enum member's text by reflection on its field.
 */
using System;
using System.ComponentModel;

namespace LordeRio.Utils.StaticExtensions.Base.Enums
{
    public static class EnumExtensions
    {
        /// <summary>The member's [Description] text, else its name.</summary>
        public static string GetDescription(this Enum value)
        {
            // An undefined number or a flags combination has no such field, so its ToString text
            // is returned.
            var field = value.GetType().GetField(value.ToString());
            var attribute = field == null ? null : (DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute));
            return attribute?.Description ?? value.ToString();
        }
    }
}
