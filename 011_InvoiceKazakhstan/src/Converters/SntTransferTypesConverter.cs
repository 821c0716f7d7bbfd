/*
 * Builds the list of transfer-type labels: a leading "-" entry followed by three labels taken from
 * SntTransferTypeConverter, so both converters share one set of texts. ConvertBack ignores its
 * input and returns every defined SntTransferTypeV1 member.
 */
using System;
using System.Collections.Generic;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntTransferTypesConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var result = new List<string>();
            // The dash is added before the null check, so even a null input yields a one-item
            // array containing "-".
            result.Add("-");
            if (value != null)
            {
                var itemsId = (SntTransferTypeV1[])value;
                // The order of these three calls (EAEU, then KZ, then other) is the order of the
                // returned array, not the 9.1 to 9.3 numbering in the labels.
                result.Add(new SntTransferTypeConverter().Convert(SntTransferTypeV1.ONE_PERSON_IN_EAEU, null, null, null).ToString());
                result.Add(new SntTransferTypeConverter().Convert(SntTransferTypeV1.ONE_PERSON_IN_KZ, null, null, null).ToString());
                result.Add(new SntTransferTypeConverter().Convert(SntTransferTypeV1.OTHER, null, null, null).ToString());
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return (SntTransferTypeV1[])Enum.GetValues(typeof(SntTransferTypeV1));
        }
    }
}
