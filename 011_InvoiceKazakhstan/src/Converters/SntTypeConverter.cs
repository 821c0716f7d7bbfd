/*
 * Displays the three SntType members as Russian labels and converts those labels back. Convert
 * casts straight to SntType, so it needs the boxed enum. ConvertBack uses "as string" and returns
 * null for non-string or unmatched input.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntTypeConverter : IValueConverter
    {
        public object Convert(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Empty string for any value outside the three cases.
            var result = string.Empty;
            // A null argument throws NullReferenceException on unboxing.
            switch ((SntType)status)
            {
                case SntType.PRIMARY_SNT:
                    result = "Первичная";
                    break;
                case SntType.RETURNED_SNT:
                    result = "На возврат товаров";
                    break;
                case SntType.FIXED_SNT:
                    result = "Исправленная (аннулированная, отклоненная)";
                    break;
            }
            return result;
        }

        public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            object result = null;

            // Matching is exact, including the parenthesised part of the FIXED_SNT label.
            switch (status as string)
            {
                case "Первичная":
                    result = SntType.PRIMARY_SNT;
                    break;
                case "На возврат товаров":
                    result = SntType.RETURNED_SNT;
                    break;
                case "Исправленная (аннулированная, отклоненная)":
                    result = SntType.FIXED_SNT;
                    break;
            }

            return result;
        }
    }
}
