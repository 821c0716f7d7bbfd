/*
 * A WPF binding converter that negates a bool in both directions, so Convert and ConvertBack do
 * the same thing. A null or non-bool value makes the unboxing cast throw.
 */
using System;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class BoolInverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return (!(bool)value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return (!(bool)value);
        }
    }
}
