/*
 * Passes a bound value through unchanged in both directions. Convert casts it to an
 * ObservableCollection of MySntInfo, so null passes through but a non-null value of another type
 * throws InvalidCastException.
 */
using InvoiceKazakhstan.Models;
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class ObjectToObservableCollectionConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object window, CultureInfo culture)
        {
            return (ObservableCollection<MySntInfo>)value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value;
        }
    }
}
