/*
 * AppendField writes a value in invariant culture followed by a tab, so every field, including the
 * last one on a line, ends with a tab.
 */
using System.Text;

namespace WarehouseProExportToDatecsScales
{
    internal static class Extensions
    {
        private const char delimiter = '\t';

        internal static void AppendField(this StringBuilder sb, object value)
        {
            sb.Append(System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
            sb.Append(delimiter);
        }
    }
}
