/*
 * Builds picker labels for an array of SntImportTypeV1 values, starting with "-". ConvertBack
 * returns all defined enum values from Enum.GetValues regardless of its input.
 */
using InvoiceKazakhstan.ENUMs;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntImportTypesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            List<string> result = new List<string>();
            // The leading "-" pairs with SntImportTypeConverter, which maps "-" back to the zero
            // value.
            result.Add("-");
            if (value != null)
            {
                foreach (SntImportTypeV1 code in (SntImportTypeV1[])value)
                {
                    // Only the five labelled values add entries, and any other value, zero
                    // included, is skipped. So positions here need not line up with positions in
                    // the input array.
                    switch (code)
                    {
                        case SntImportTypeV1.IMPORT:
                            result.Add("7.1 Ввоз товаров на территорию РК (Импорт)"); break;
                        case SntImportTypeV1.IMPORT_FOR_PROCESSING:
                            result.Add("7.2 Ввоз на переработку"); break;
                        case SntImportTypeV1.TEMPORARY_IMPORT:
                            result.Add("7.3 Временный ввоз"); break;
                        case SntImportTypeV1.IMPORT_OF_TEMPORARY_EXPORTED_PRODUCT:
                            result.Add("7.4 Ввоз временно вывезенного товара"); break;
                        case SntImportTypeV1.IMPORT_IN_SEZ:
                            result.Add("7.5 Ввоз товаров на территорию СЭЗ"); break;
                    }
                }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (SntImportTypeV1[])Enum.GetValues(typeof(SntImportTypeV1));
        }
    }
}
