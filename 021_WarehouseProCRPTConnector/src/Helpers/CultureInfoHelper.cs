/*
 * Builds a CultureInfo for the given name with dot decimal separators, a hyphen negative sign and
 * dd.MM.yyyy short dates. It only returns the culture, and Listener assigns it to the request
 * thread.
 */
using System.Globalization;

namespace WarehouseProCRPTConnector.Helpers
{
    class CultureInfoHelper
    {
        internal static CultureInfo SetUICulture(string cultureName)
        {
            CultureInfo cultureInfo = new CultureInfo(cultureName)
            {
                NumberFormat = { NumberDecimalSeparator = @".", CurrencyDecimalSeparator = @".", NegativeSign = @"-" },
                DateTimeFormat = {ShortDatePattern = @"dd.MM.yyyy" }
            };
            return cultureInfo;
        }
    }
}
