using System;

namespace ImportExportCloudCart.Application.Managers
{
    internal partial class ImportManager
    {
        /// <summary>
        /// Text columns of the warehouse hold up to this many characters.
        /// </summary>
        private const int MaxTextLength = 255;

        /// <summary>
        /// The date of the order being imported.
        /// </summary>
        private DateTime statusBarTag;

        /// <summary>
        /// Returns the record with its text fields as the warehouse's columns take them: a missing
        /// text becomes empty and a longer one is cut to MaxTextLength characters.
        /// </summary>
        private T ValidateStringFields<T>(T record)
        {
            object boxed = record;
            foreach (var field in typeof(T).GetFields())
            {
                if (field.FieldType != typeof(string))
                    continue;
                string value = (string)field.GetValue(boxed) ?? string.Empty;
                field.SetValue(boxed, value.Length > MaxTextLength ? value.Substring(0, MaxTextLength) : value);
            }
            return (T)boxed;
        }
    }
}
