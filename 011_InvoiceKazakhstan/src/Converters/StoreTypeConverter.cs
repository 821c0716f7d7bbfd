/*
 * Gives Russian labels for two eStoreType members and an English one for MOBILE_STORE, and maps
 * them back to the enum. The class has no access modifier, so it is internal to its assembly,
 * unlike the other converters here.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.TaxpayerStoreWebService;

namespace InvoiceKazakhstan.Converters
{
    class StoreTypeConverter : IValueConverter
    {
        public object Convert(object type, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var result = string.Empty;
            // The cast requires a boxed eStoreType; unlisted values give an empty string.
            switch ((eStoreType)type)
            {
                case eStoreType.POINT_OF_SALE:
                    result = "Точка продаж";
                    break;
                case eStoreType.STORE_HOUSE:
                    result = "Склад";
                    break;
                case eStoreType.MOBILE_STORE:
                    result = "Mobile Store";
                    break;
            }
            return result;
        }

        public object ConvertBack(object type, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            object result = null;

            // "Mobile Store" must match with the same case and spacing. Non-string input yields
            // null.
            switch (type as string)
            {
                case "Точка продаж":
                    result = eStoreType.POINT_OF_SALE;
                    break;
                case "Склад":
                    result = eStoreType.STORE_HOUSE;
                    break;
                case "Mobile Store":
                    result = eStoreType.MOBILE_STORE;
                    break;
            }

            return result;
        }
    }
}
