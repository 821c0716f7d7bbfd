using System;

namespace ImportExportCloudCart.Application.Helpers
{
    static class Common
    {
        /// <summary>
        /// Method used to obtain the Description attribute of an enum value
        /// </summary>
        /// <param name="enumType">Type of the enum</param>
        /// <returns>Returns the specific Enum Attributes</returns>
        internal static string GetDescription(Enum enumType)
        {
            var fieldInfo = enumType.GetType().GetField(enumType.ToString());
            var attributes = (System.ComponentModel.DescriptionAttribute[])fieldInfo.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : enumType.ToString();
        }
    }
}
