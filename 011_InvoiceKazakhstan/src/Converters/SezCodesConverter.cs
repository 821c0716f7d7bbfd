/*
 * Produces a blank entry followed by the zone names for codes 1 up to the length of the incoming
 * long array, taken from SezCodeConverter. ConvertBack returns the codes 0 to 12, so index n in
 * one list matches index n in the other.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SezCodesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            List<string> result = new List<string>();
            result.Add("");
            if (value != null)
            {
                long[] codes = (long[])value;
                // Only the array's length is read, never its values. Twelve elements give codes 1
                // to 12, and any position past 12 gets an empty name.
                for (long i = 1; i <= codes.Length; i++)
                {
                    result.Add(new SezCodeConverter().Convert(i, typeof(string), null, null).ToString());
                }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return new long[] { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12 };
        }
    }
}
