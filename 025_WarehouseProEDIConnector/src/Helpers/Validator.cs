namespace WarehouseProEDIConnector.Helpers
{
    using System.Text.RegularExpressions;

    /// <summary>
    /// Represents helper class for validations.
    /// </summary>
    public static class Validator
    {
        /// <summary>
        /// Validates mail adress.
        /// </summary>
        /// <param name="mail">Mail name.</param>
        /// <returns>Validation result.</returns>
        public static bool IsValidMail(string mail)
        {
            // The pattern is anchored and case-insensitive, so the whole text must be an
            // address, in upper or lower case, with a top-level domain of two letters or more.
            // A null mail throws.
            return Regex.IsMatch(mail, @"^[.\-_a-z0-9]+@([a-z0-9][\-a-z0-9]+\.)+[a-z]{2,}\z", RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// Gets only digit characters of the string value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The digits.</returns>
        public static string GetDigitsOnly(string value)
        {
            string result = string.Empty;
            for (int i = 0; i < value.Length; i++)
            {
                if (char.IsDigit(value[i]))
                {
                    // Strings are immutable, so each digit builds a new string. char.IsDigit
                    // accepts Unicode decimal digits, not only 0 to 9.
                    result += value[i].ToString();
                }
            }

            // Both branches return an empty string when no digits are found. A null value throws.
            if (result.Length > 0)
            {
                return result;
            }
            else
            {
                return string.Empty;
            }
        }
    }
}
