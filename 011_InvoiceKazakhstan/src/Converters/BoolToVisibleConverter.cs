/*
 * A WPF converter that maps true to Visible and false to Collapsed. ConvertBack returns true only
 * for Visible, so Hidden and Collapsed both map back to false.
 */
using System;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class BoolToVisibleConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return ((bool)value) ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return ((System.Windows.Visibility)value)==System.Windows.Visibility.Visible ? true : false;
        }
    }
}
