/*
 * Turns businessProfileType enum values into Russian display labels for WPF bindings, and turns
 * them back, through two mirrored switch statements. Each label must stay identical in both
 * switches for a value to survive a round trip. Convert returns an empty string for null and the
 * enum's own name for members that have no label. ConvertBack maps any text it does not recognise
 * to ADMIN_ENTERPRISE.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.SessionService;

namespace InvoiceKazakhstan.Converters
{
    public class BusinessProfileTypeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Stays empty when value is null, so a bound text shows blank.
            string result = string.Empty;
            if (value != null)
            {
                switch ((businessProfileType)value)
                {
                    case businessProfileType.ADMIN_ENTERPRISE:
                        result = "Руководитель юридического лица";
                        break;
                    case businessProfileType.USER:
                        result = "Пользователь приглашенный в предприятие";
                        break;
                    case businessProfileType.ENTREPRENEUR:
                        result = "Индивидуальный предприниматель";
                        break;
                    case businessProfileType.ENTREPRENEUR_USER:
                        result = "Пользователь работающий в ИП";
                        break;
                    case businessProfileType.INDIVIDUAL:
                        result = "Физическое лицо";
                        break;
                    case businessProfileType.PROJECT_ADMIN:
                        result = "Профиль руководителя проекта (управляет пользователями в рамках проекта)";
                        break;
                    case businessProfileType.PROJECT_USER:
                        result = "Пользователь работающий в рамках проекта";
                        break;
                    // Enum members without a label fall back to their identifier text. ConvertBack
                    // cannot turn that identifier back and yields ADMIN_ENTERPRISE instead.
                    default:
                        result = value.ToString(); break;
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // This default is returned when no case matches, including for the identifier fallback
            // that Convert can produce. A null value throws at value.ToString() below.
            businessProfileType result = businessProfileType.ADMIN_ENTERPRISE;
            switch (value.ToString())
            {
                case "Руководитель юридического лица":
                    result = businessProfileType.ADMIN_ENTERPRISE;
                    break;
                case "Пользователь приглашенный в предприятие":
                    result = businessProfileType.USER;
                    break;
                case "Индивидуальный предприниматель":
                    result = businessProfileType.ENTREPRENEUR;
                    break;
                case "Пользователь работающий в ИП":
                    result = businessProfileType.ENTREPRENEUR_USER;
                    break;
                case "Физическое лицо":
                    result = businessProfileType.INDIVIDUAL;
                    break;
                case "Профиль руководителя проекта (управляет пользователями в рамках проекта)":
                    result = businessProfileType.PROJECT_ADMIN;
                    break;
                case "Пользователь работающий в рамках проекта":
                    result = businessProfileType.PROJECT_USER;
                    break;
            }
            return result;
        }
    }
}
