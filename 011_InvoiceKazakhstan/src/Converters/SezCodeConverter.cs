/*
 * Translates a zone code from 1 to 12 into its name string, and a name back into its code. The two
 * switch statements are exact inverses of each other. A code outside 1 to 12 becomes an empty
 * name, and a name matching no case becomes 0. SezCodesConverter relies on this class to fill its
 * list.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SezCodeConverter : System.Windows.Data.IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string sezName = string.Empty;
            // Unboxing requires a boxed long. A boxed int such as 5 throws InvalidCastException,
            // and null throws NullReferenceException. SezCodesConverter passes a long loop
            // counter, which meets this requirement.
            long code = (long)value;
            switch (code)
            {
                case 1:
                    sezName = "Астана – новый город";
                    break;
                case 2:
                    sezName = "Сарыарка";
                    break;
                case 3:
                    sezName = "Национальный индустриальный нефтехимический технопарк";
                    break;
                case 4:
                    sezName = "Морпорт Актау";
                    break;
                case 5:
                    sezName = "Оңтүстік";
                    break;
                case 6:
                    sezName = "Химический Парк Тараз";
                    break;
                case 7:
                    sezName = "Хоргос – Восточные Ворота";
                    break;
                case 8:
                    sezName = "Парк инновационных технологий";
                    break;
                case 9:
                    sezName = "Павлодар";
                    break;
                case 10:
                    sezName = "Астана - Технополис";
                    break;
                case 11:
                    sezName = "Turkistan";
                    break;
                case 12:
                    sezName = "МЦПС «Хоргос»";
                    break;
            }
            return sezName;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // 0 is the result for any unmatched name, including an empty string. It lines up with
            // the leading 0 in SezCodesConverter.ConvertBack, which pairs with that converter's
            // blank first entry.
            long type = 0;
            // Matching is exact and case-sensitive, down to the dash characters. "Астана – новый
            // город" uses a different dash from "Астана - Технополис", so text written with the
            // other dash returns 0. A null value throws on ToString.
            switch (value.ToString())
            {
                case "Астана – новый город":
                    type = 1;
                    break;
                case "Сарыарка":
                    type = 2;
                    break;
                case "Национальный индустриальный нефтехимический технопарк":
                    type = 3;
                    break;
                case "Морпорт Актау":
                    type = 4;
                    break;
                case "Оңтүстік":
                    type = 5;
                    break;
                case "Химический Парк Тараз":
                    type = 6;
                    break;
                case "Хоргос – Восточные Ворота":
                    type = 7;
                    break;
                case "Парк инновационных технологий":
                    type = 8;
                    break;
                case "Павлодар":
                    type = 9;
                    break;
                case "Астана - Технополис":
                    type = 10;
                    break;
                case "Turkistan":
                    type = 11;
                    break;
                case "МЦПС «Хоргос»":
                    type = 12;
                    break;
            }
            return type;
        }
    }
}
