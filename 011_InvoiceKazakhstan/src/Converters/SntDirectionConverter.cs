/*
 * Shows an SntDirection value as Russian text for incoming or outgoing, and turns that text back
 * into the enum value.
 */
using InvoiceKazakhstan.SntWebService;
using System;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntDirectionConverter : IValueConverter
    {
        public object Convert(object direction, Type targetType, object parameter, CultureInfo culture)
        {
            string directionTxt = string.Empty;
            // Unboxing needs a boxed SntDirection, and null throws NullReferenceException. A
            // direction with no case gives an empty string.
            switch ((SntDirection)direction)
            {
                case SntDirection.INBOUND:
                    directionTxt = "Входящие"; break;
                case SntDirection.OUTBOUND:
                    directionTxt = "Исходящие"; break;
            }
            return directionTxt;
        }

        public object ConvertBack(object direction, Type targetType, object parameter, CultureInfo culture)
        {
            object item = null;
            // The as cast gives null for non-string input. Null, like any unmatched text, matches
            // no case and returns null.
            switch (direction as string)
            {
                case "Входящие":
                    item = SntDirection.INBOUND; break;
                case "Исходящие":
                    item = SntDirection.OUTBOUND; break;
            }
            return item;
        }
    }
}
