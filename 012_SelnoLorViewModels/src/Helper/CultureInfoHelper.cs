using System.Globalization;

namespace SelnoLor.Helper
{
    public static class CultureInfoHelper
    {
        /// <summary>The named culture with a dot for decimals and dates as dd.MM.yyyy.</summary>
        public static CultureInfo SetUICulture(string cultureName)
        {
            return new CultureInfo(cultureName)
            {
                NumberFormat = { NumberDecimalSeparator = ".", CurrencyDecimalSeparator = ".", NegativeSign = "-" },
                DateTimeFormat = { ShortDatePattern = "dd.MM.yyyy" },
            };
        }
    }
}
