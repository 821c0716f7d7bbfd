/*
 * Converts between SntImportTypeV1 values and their labels 7.1 to 7.5, showing the zero value as
 * "-". Its strings must match SntImportTypesConverter's exactly for a picked label to convert
 * back.
 */
using InvoiceKazakhstan.ENUMs;
using System;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntImportTypeConverter : IValueConverter
    {

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string type = string.Empty;
            if (value != null)
            {
                // Null gives an empty string. A boxed value that is not an SntImportTypeV1 throws
                // InvalidCastException. A value with no case also gives an empty string.
                switch ((SntImportTypeV1)value)
                {
                    case SntImportTypeV1.IMPORT:
                        type = "7.1 Ввоз товаров на территорию РК (Импорт)"; break;
                    case SntImportTypeV1.IMPORT_FOR_PROCESSING:
                        type = "7.2 Ввоз на переработку"; break;
                    case SntImportTypeV1.TEMPORARY_IMPORT:
                        type = "7.3 Временный ввоз"; break;
                    case SntImportTypeV1.IMPORT_OF_TEMPORARY_EXPORTED_PRODUCT:
                        type = "7.4 Ввоз временно вывезенного товара"; break;
                    case SntImportTypeV1.IMPORT_IN_SEZ:
                        type = "7.5 Ввоз товаров на территорию СЭЗ"; break;
                    // The literal 0 stands for the enum's zero value whether or not the enum names
                    // it, and it pairs with the "-" case in ConvertBack.
                    case 0:
                        type = "-"; break;
                }
            }
            return type;
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            object item = null;
            // A null value throws on ToString. Text matching no case returns null.
            switch (value.ToString())
            {
                case "7.1 Ввоз товаров на территорию РК (Импорт)": item = SntImportTypeV1.IMPORT; break;
                case "7.2 Ввоз на переработку": item = SntImportTypeV1.IMPORT_FOR_PROCESSING; break;
                case "7.3 Временный ввоз": item = SntImportTypeV1.TEMPORARY_IMPORT; break;
                case "7.4 Ввоз временно вывезенного товара": item = SntImportTypeV1.IMPORT_OF_TEMPORARY_EXPORTED_PRODUCT; break;
                case "7.5 Ввоз товаров на территорию СЭЗ": item = SntImportTypeV1.IMPORT_IN_SEZ; break;
                case "-": item = (SntImportTypeV1)0; break;
            }
            return item;
        }
    }
}
