/*
 * Builds a list of display labels for twelve fixed transport-type codes by running each code
 * through InvoiceTransportTypeConverter, with a blank entry first. ConvertBack ignores its input
 * and returns the same twelve codes in the same order.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class InvoiceTransportTypesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            List<string> result = new List<string>();
            // The blank entry is position 0, so each later position n holds the label for
            // codes[n - 1].
            result.Add("");
            // Only null is tested here. The value's content is never read, so any non-null value
            // yields the full list of thirteen entries.
            if (value != null)
            {
                long[] codes = new long[] { 10, 20, 30, 31, 32, 40, 50, 71, 72, 80, 90, 99 };
                for (long i = 0; i < codes.Length; i++)
                {
                    result.Add(new InvoiceTransportTypeConverter().Convert(codes[i], typeof(string), null, null).ToString());
                }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // This array has to match the one in Convert, order included, for label positions to
            // line up with codes.
            return new long[] { 10, 20, 30, 31, 32, 40, 50, 71, 72, 80, 90, 99 };
        }
    }
}
