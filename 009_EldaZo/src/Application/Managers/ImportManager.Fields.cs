using System.Linq;
using System.Reflection;

namespace EldaZo.Application.Managers
{
    internal partial class ImportManager
    {
        /// <summary>
        /// A record as the database takes it: every text field set, none longer than its column
        /// (255 characters).
        /// </summary>
        private static T ValidateStringFields<T>(T record)
        {
            object boxed = record;
            foreach (FieldInfo field in typeof(T).GetFields().Where(f => f.FieldType == typeof(string)))
            {
                string value = (string)field.GetValue(boxed) ?? "";
                field.SetValue(boxed, value.Length > 255 ? value.Substring(0, 255) : value);
            }
            return (T)boxed;
        }
    }
}
