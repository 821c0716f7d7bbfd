namespace WarehouseProEDIConnector.Helpers
{
    using System;
    using System.Globalization;
    using System.Threading;

    /// <summary>
    /// Represents helper class to convert digits.
    /// </summary>
    public static class DigitalConverter
    {
        /// <summary>
        /// The decimal separator..
        /// </summary>
        private static string DecimalSeparator = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator[0].ToString();
        #region Methods
        /// <summary>
        /// Represents F-format converting.
        /// </summary>
        /// <param name="value">The value to be converted.</param>
        /// <param name="format">The value format.</param>
        /// <returns>Format digital value.</returns>
        /// <exception cref="ArgumentNullException">Event if value is null.</exception>
        public static string Format(string value, string format)
        {
            if (ReferenceEquals(value, null))
            {
                throw new ArgumentNullException("value");
            }

            if (ReferenceEquals(format, null))
            {
                throw new ArgumentNullException("format");
            }

            // Only the length of format after its first two characters counts as the decimal
            // places: "0.00" gives "{0:F2}", so 1.5 becomes "1.50". A format shorter than two
            // characters throws.
            string numberFormat = "{0:F" + format.Substring(2, format.Length - 2).Length + "}";
            // The number is written with the UI culture, so its separator may differ from the one
            // ConvertToDouble parsed with.
            return string.Format(Thread.CurrentThread.CurrentUICulture, numberFormat, ConvertToDouble(value));
        }

        /// <summary>
        /// Convert string to double.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns>The double value of the input.</returns>
        private static double ConvertToDouble(string input)
        {
            input = input.Trim();
            // The number is read with a copy of the calling thread's culture that uses "." as the
            // decimal separator; the thread's own culture is left as it is.
            var format = new CultureInfo(Thread.CurrentThread.CurrentCulture.ToString());
            format.NumberFormat.NumberDecimalSeparator = ".";
            if (input.Length == 0)
            {
                input = "0";
            }

            if (input == "0" || input == "," || input == ".")
            {
                return 0;
            }

            // Commas become dots so "1,5" and "1.5" both parse as 1.5 under the dot-separator
            // culture above.
            input = input.Replace(",", ".");
            return Convert.ToDouble(input, format);
        }

        /// <summary>
        /// Represents to decimal converting.
        /// </summary>
        /// <param name="value">The value to be converted.</param>
        /// <param name="format">The value format.</param>
        /// <returns>Decimal value.</returns>
        public static decimal ToDecimal(string value, string format)
        {
            try
            {
                // Any failure in formatting or parsing, including a null value or format, yields
                // zero. The text is read with the UI culture that Format wrote it with.
                return decimal.Parse(Format(value, format), NumberStyles.Any, Thread.CurrentThread.CurrentUICulture);
            }
            catch (Exception)
            {
                return decimal.Zero;
            }
        }

        /// <summary>
        /// Represents to integer converting.
        /// </summary>
        /// <param name="value">The value to be converted.</param>
        /// <returns>Integer value.</returns>
        public static int ToInteger(string value)
        {
            try
            {
                // NumberStyles.Any accepts signs, thousands separators and currency symbols; a
                // value with a fractional part, an overflow or null returns 0.
                return int.Parse(value, NumberStyles.Any);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Represents to long converting.
        /// </summary>
        /// <param name="value">The value to be converted.</param>
        /// <returns>Long value.</returns>
        public static long ToLong(string value)
        {
            try
            {
                return long.Parse(value, NumberStyles.Any);
            }
            catch (Exception)
            {
                return 0;
            }
        }
        #endregion
    }
}
