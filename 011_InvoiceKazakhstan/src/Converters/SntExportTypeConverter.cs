/*
 * Converts between SntExportTypeV1 values and their numbered labels 8.1 to 8.6, showing the zero
 * value as "-". ConvertBack matches text exactly, so the labels in both switches must stay
 * identical to each other and to those in SntExportTypesConverter.
 */
using InvoiceKazakhstan.ENUMs;
using System;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntExportTypeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string type = string.Empty;
            if (value != null)
            {
                // Null input skips the switch and yields an empty string. A boxed value of another
                // type throws InvalidCastException on unboxing. Any enum value without a case also
                // yields an empty string.
                switch ((SntExportTypeV1)value)
                {
                    case SntExportTypeV1.EXPORT:
                        type = "8.1 Вывоз товаров с территории РК (Экспорт)"; break;
                    case SntExportTypeV1.EXPORT_FOR_PROCESSING:
                        type = "8.2 Вывоз на переработку"; break;
                    case SntExportTypeV1.TEMPORARY_EXPORT:
                        type = "8.3 Временный вывоз"; break;
                    case SntExportTypeV1.EXPORT_OF_TEMPORARY_IMPORTED_PRODUCT:
                        type = "8.4 Вывоз временно ввезенного товара"; break;
                    case SntExportTypeV1.EXPORT_FROM_SEZ:
                        type = "8.5 Вывоз товаров с территории СЭЗ"; break;
                    case SntExportTypeV1.AIRCRAFT_REFUELING:
                        type = "8.6 Заправка воздушного судна"; break;
                    // The literal 0 converts implicitly to the enum type, so this arm catches the
                    // zero value whether or not the enum names it.
                    case 0:
                        type = "-"; break;
                }
            }
            return type;
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            object item = null;
            // A null value throws on ToString. Text that matches no case returns null rather than
            // an enum value.
            switch (value.ToString())
            {
                case "8.1 Вывоз товаров с территории РК (Экспорт)":
                    item = SntExportTypeV1.EXPORT; break;
                case "8.2 Вывоз на переработку":
                    item = SntExportTypeV1.EXPORT_FOR_PROCESSING; break;
                case "8.3 Временный вывоз":
                    item = SntExportTypeV1.TEMPORARY_EXPORT; break;
                case "8.4 Вывоз временно ввезенного товара":
                    item = SntExportTypeV1.EXPORT_OF_TEMPORARY_IMPORTED_PRODUCT; break;
                case "8.5 Вывоз товаров с территории СЭЗ":
                    item = SntExportTypeV1.EXPORT_FROM_SEZ; break;
                case "8.6 Заправка воздушного судна":
                    item = SntExportTypeV1.AIRCRAFT_REFUELING; break;
                case "-":
                    item = (SntExportTypeV1)0; break;
            }
            return item;
        }
    }
}
