/*
 * Translates a SntProductCategory value to its Russian display label for WPF bindings, and
 * translates the label back. Convert accepts either the enum itself or its name as a string,
 * because it parses value.ToString() with Enum.Parse, and it returns an empty string for null.
 * ConvertBack is the exact inverse of the ten labels: it matches the whole string and returns the
 * enum member, or null when nothing matches. Each label is written once in each method, so
 * changing one spelling without the other breaks the round trip. SntProductCategorysConverter
 * holds a third copy of the same labels.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntProductCategoryConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Stays empty for null input and for any parsed member not listed below.
            string result = string.Empty;
            if (value != null)
                switch ((SntProductCategory)Enum.Parse(typeof (SntProductCategory), value.ToString()))
                {
                    case SntProductCategory.GENERAL:
                        result = "Общая";
                        break;
                    case SntProductCategory.ETHANOL:
                        result = "Этиловый спирт";
                        break;
                    case SntProductCategory.WINEMATERIAL:
                        result = "Виноматериалы";
                        break;
                    case SntProductCategory.ALCOHOLBEER:
                        result = "Пиво";
                        break;
                    case SntProductCategory.ALCOHOLEXCEPTBEER:
                        result = "Алкоголь(кроме пива)";
                        break;
                    case SntProductCategory.OIL:
                        result = "Нефть";
                        break;
                    case SntProductCategory.BIOFUEL:
                        result = "Биотопливо";
                        break;
                    case SntProductCategory.TOBACCO:
                        result = "Табак";
                        break;
                    case SntProductCategory.PRODUCTWITHDIGITALMARK:
                        result = "Цифровая маркировка";
                        break;
                    case SntProductCategory.EXPORTCONTROL:
                        result = "Экспортный контроль";
                        break;
                }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Stays null when the text matches no label. Matching is exact and case-sensitive, so
            // a label with extra spaces also returns null.
            object result = null;
            // value must not be null, since ToString is called on it directly.
            switch (value.ToString())
            {
                case "Общая":
                    result = SntProductCategory.GENERAL;
                    break;
                case "Этиловый спирт":
                    result = SntProductCategory.ETHANOL;
                    break;
                case "Виноматериалы":
                    result = SntProductCategory.WINEMATERIAL;
                    break;
                case "Пиво":
                    result = SntProductCategory.ALCOHOLBEER;
                    break;
                case "Алкоголь(кроме пива)":
                    result = SntProductCategory.ALCOHOLEXCEPTBEER;
                    break;
                case "Нефть":
                    result = SntProductCategory.OIL;
                    break;
                case "Биотопливо":
                    result = SntProductCategory.BIOFUEL;
                    break;
                case "Табак":
                    result = SntProductCategory.TOBACCO;
                    break;
                case "Цифровая маркировка":
                    result = SntProductCategory.PRODUCTWITHDIGITALMARK;
                    break;
                case "Экспортный контроль":
                    result = SntProductCategory.EXPORTCONTROL;
                    break;
            }
            return result;
        }
    }
}
