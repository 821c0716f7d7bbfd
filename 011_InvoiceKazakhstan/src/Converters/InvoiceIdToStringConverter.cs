/*
 * Shows a long identifier as text, with zero displayed as an empty field, and parses text back to
 * a long.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
    
    
    public class InvoiceIdToStringConverter : IValueConverter
	{
		public object Convert(object id, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			return (long)id != 0 ? id.ToString() : string.Empty;
		}

		public object ConvertBack(object id, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Empty text returns 0, which matches Convert's blank for zero. For example, "" gives
			// 0 and "42" gives 42.
			return !string.IsNullOrEmpty(id.ToString()) ? long.Parse(id.ToString()) : 0;
		}
	}
}
