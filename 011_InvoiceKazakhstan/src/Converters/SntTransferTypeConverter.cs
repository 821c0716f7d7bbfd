/*
 * Shows a SntTransferTypeV1 value as a numbered Russian label and turns such labels back into the
 * enum. The zero value is shown as "-" and converts back to (SntTransferTypeV1)0, so a dash
 * round-trips to zero.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntTransferTypeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null input and unlisted non-zero values both give an empty string.
            string result = string.Empty;

            if (value != null)
            {
                switch ((SntTransferTypeV1)value)
                {
                    case SntTransferTypeV1.ONE_PERSON_IN_KZ:
                        result = "9.1 В пределах одного лица на территории РК";
                        break;
                    case SntTransferTypeV1.ONE_PERSON_IN_EAEU:
                        result = "9.2 В пределах одного лица в рамках ЕАЭС";
                        break;
                    case SntTransferTypeV1.OTHER:
                        result = "9.3 Иное перемещение";
                        break;
                    // Matching on 0 works whatever the members are named, since C# lets the
                    // constant 0 convert to any enum type.
                    case 0:
                        result = "-";
                        break;
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            object result = null;
            // value must not be null, as ToString is called on it directly.
            switch (value.ToString())
            {
                case "9.1 В пределах одного лица на территории РК":
                    result = SntTransferTypeV1.ONE_PERSON_IN_KZ;
                    break;
                case "9.2 В пределах одного лица в рамках ЕАЭС":
                    result = SntTransferTypeV1.ONE_PERSON_IN_EAEU;
                    break;
                case "9.3 Иное перемещение":
                    result = SntTransferTypeV1.OTHER;
                    break;
                case "-":
                    result = (SntTransferTypeV1)0;
                    break;
                // Unrecognised text comes back as the string itself rather than null, so the
                // binding receives a string instead of an enum value.
                default:
                    result = value.ToString();
                    break;
            }
            return result;
        }
    }
}
