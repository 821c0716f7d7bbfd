/*
 * Turns an eStoreType array into display labels matching those of StoreTypeConverter. In reverse
 * it returns every eStoreType member, regardless of input.
 */
using System;
using System.Collections.Generic;
using System.Windows.Data;
using InvoiceKazakhstan.TaxpayerStoreWebService;

namespace InvoiceKazakhstan.Converters
{
    public class StoreTypesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var result = new List<string>();
            // Null input gives an empty array.
            if (value != null)
            {
                // Each element keeps its position, and members outside the three cases are
                // dropped. Anything other than an eStoreType[] throws InvalidCastException at the
                // cast.
                foreach (eStoreType val in (eStoreType[])value)
                    switch (val)
                    {
                        case eStoreType.POINT_OF_SALE:
                            result.Add("Точка продаж");
                            break;
                        case eStoreType.STORE_HOUSE:
                            result.Add("Склад");
                            break;
                        case eStoreType.MOBILE_STORE:
                            result.Add("Mobile Store");
                            break;
                    }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The argument is ignored, so a selection cannot narrow the result.
            return (eStoreType[])Enum.GetValues(typeof(eStoreType));
        }
    }
}
