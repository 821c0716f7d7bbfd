/*
 * Turns an array of SntExportTypeV1 values into picker labels, always starting with "-".
 * ConvertBack ignores its input and returns every value the enum defines.
 */
using InvoiceKazakhstan.ENUMs;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntExportTypesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            List<string> result = new List<string>();
            // "-" is the same text SntExportTypeConverter uses for the zero value, so choosing it
            // converts back to (SntExportTypeV1)0.
            result.Add("-");
            if (value != null)
            {
                foreach (SntExportTypeV1 code in (SntExportTypeV1[])value)
                {
                    // Values without a case add nothing, so the list can be shorter than the array
                    // and positions need not match it. For example, a zero value in the input does
                    // not produce a second "-".
                    switch (code)
                    {
                        case SntExportTypeV1.EXPORT:
                            result.Add("8.1 Вывоз товаров с территории РК (Экспорт)"); break;
                        case SntExportTypeV1.EXPORT_FOR_PROCESSING:
                            result.Add("8.2 Вывоз на переработку"); break;
                        case SntExportTypeV1.TEMPORARY_EXPORT:
                            result.Add("8.3 Временный вывоз"); break;
                        case SntExportTypeV1.EXPORT_OF_TEMPORARY_IMPORTED_PRODUCT:
                            result.Add("8.4 Вывоз временно ввезенного товара"); break;
                        case SntExportTypeV1.EXPORT_FROM_SEZ:
                            result.Add("8.5 Вывоз товаров с территории СЭЗ"); break;
                        case SntExportTypeV1.AIRCRAFT_REFUELING:
                            result.Add("8.6 Заправка воздушного судна"); break;
                    }
                }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (SntExportTypeV1[])Enum.GetValues(typeof(SntExportTypeV1));
        }
    }
}
