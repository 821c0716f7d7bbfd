/*
 * Converts SntTransportTypeV1 values to lettered Russian labels, a. through f., and converts them
 * back. Convert parses value.ToString() with Enum.Parse, so it accepts the enum or its name as a
 * string. ConvertBack needs the exact label text and returns null for anything else. The labels
 * are duplicated in both methods, so any edit must be made in both places.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntTransportTypeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Empty string is returned for null input and for a parsed member not among the six
            // cases.
            var result = string.Empty;
            if (value != null)
            {
                try
                {
                    // A name that is not a SntTransportTypeV1 member makes Enum.Parse throw
                    // ArgumentException. The catch block below rethrows it unchanged, so the
                    // caller receives it.
                    switch ((SntTransportTypeV1)Enum.Parse(typeof(SntTransportTypeV1), value.ToString()))
                    {
                        case SntTransportTypeV1.AUTOMOBILE:
                            result = "a. Автомобильный";
                            break;
                        case SntTransportTypeV1.RAILWAY:
                            result = "b. Железнодорожный";
                            break;
                        case SntTransportTypeV1.AIR:
                            result = "c. Воздушный";
                            break;
                        case SntTransportTypeV1.MARINE:
                            result = "d. Морской или внутренний вводный";
                            break;
                        case SntTransportTypeV1.PIPELINE:
                            result = "e. Трубопровод";
                            break;
                        case SntTransportTypeV1.MULTIMODAL:
                            result = "f. Мультимодальный";
                            break;
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            object result = null;
            // value must not be null, since ToString is called on it directly. Matching is exact,
            // so "a. Автомобильный" maps to AUTOMOBILE, while the same word without its letter
            // prefix returns null.
            switch (value.ToString())
            {
                case "a. Автомобильный":
                    result = SntTransportTypeV1.AUTOMOBILE;
                    break;
                case "b. Железнодорожный":
                    result = SntTransportTypeV1.RAILWAY;
                    break;
                case "c. Воздушный":
                    result = SntTransportTypeV1.AIR;
                    break;
                case "d. Морской или внутренний вводный":
                    result = SntTransportTypeV1.MARINE ;
                    break;
                case "e. Трубопровод":
                    result = SntTransportTypeV1.PIPELINE ;
                    break;
                case "f. Мультимодальный":
                    result = SntTransportTypeV1.MULTIMODAL ;
                    break;
            }
            return result;
        }
    }
}
