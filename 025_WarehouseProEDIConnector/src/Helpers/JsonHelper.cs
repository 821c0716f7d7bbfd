namespace WarehouseProEDIConnector.Helpers
{
    using System.Collections.Generic;
    using System.Diagnostics;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using System;

    /// <summary>
    /// Represents JSON helper.
    /// </summary>
    internal static class JsonHelper
    {
        /// <summary>
        /// The settings
        /// </summary>
        private static JsonSerializerSettings settings;

        /// <summary>
        /// Gets the settings.
        /// </summary>
        public static JsonSerializerSettings Settings
        {
            get
            {
                if (settings == null)
                {
                    settings = new JsonSerializerSettings();
                }

                // These options are set again on every read, so callers always get ignore-null and
                // ignore-missing-member behaviour even if the shared instance was changed.
                settings.NullValueHandling = NullValueHandling.Ignore;
                settings.MissingMemberHandling = MissingMemberHandling.Ignore;
                return settings;
            }
        }

        /// <summary>
        /// Froms the class.
        /// </summary>
        /// <typeparam name="T">The type.</typeparam>
        /// <param name="data">The data.</param>
        /// <param name="isEmptyToNull">if set to <c>true</c> [is empty to null].</param>
        /// <param name="jsonSettings">The json settings.</param>
        /// <returns>The JSON.</returns>
        [DebuggerStepThrough]
        public static string FromClass<T>(T data, bool isEmptyToNull = false, JsonSerializerSettings jsonSettings = null)
        {
            string result = string.Empty;
            // A default value (null, or zero for value types) yields an empty string rather than
            // serialized JSON.
            if (!EqualityComparer<T>.Default.Equals(data, default(T)))
            {
                result = JsonConvert.SerializeObject(data, jsonSettings);
            }

            if (!isEmptyToNull)
            {
                return result;
            }

            // With isEmptyToNull, an object that serializes with no members becomes the JSON
            // literal null.
            if (result == "{}")
            {
                return "null";
            }

            return result;
        }

        /// <summary>
        /// Tos the class.
        /// </summary>
        /// <typeparam name="T">The type.</typeparam>
        /// <param name="data">The data.</param>
        /// <param name="jsonSettings">The json settings.</param>
        /// <returns>The object.</returns>
        [DebuggerStepThrough]
        public static T ToClass<T>(string data, JsonSerializerSettings jsonSettings = null)
        {
            // Text that is null, empty, or not an object or array yields default(T) instead of
            // throwing. The jsonSettings argument is not passed to the deserializer.
            if (!string.IsNullOrEmpty(data) && IsValidJson(data))
            {
                return JsonConvert.DeserializeObject<T>(data);
            }

            return default(T);
        }

        /// <summary>
        /// Checks json string it should return false if text is does not have correct tags begin should be { or end should be }.
        /// </summary>
        /// <param name="strInput">The string to be checked.</param>
        /// <returns>The check result.</returns>
        [DebuggerStepThrough]
        private static bool IsValidJson(string strInput)
        {
            strInput = strInput.Trim();

            // Only text wrapped in braces or brackets is parsed; bare values such as numbers or
            // quoted strings are rejected.
            if (strInput.StartsWith("{") && strInput.EndsWith("}") ||
                strInput.StartsWith("[") && strInput.EndsWith("]"))
            {
                bool result;
                try
                {
                    // The parse is done only to catch malformed text; its result is discarded and
                    // the text is parsed again by the caller.
                    JToken.Parse(strInput);
                    result = true;
                }
                catch (JsonReaderException jex)
                {
                    Console.WriteLine(jex.Message);
                    result = false;
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                    result = false;
                }

                return result;
            }

            return false;
        }

        /// <summary>
        /// Returns a JSON <see cref="String"/> that represents the specified object.
        /// </summary>
        /// <returns>
        /// A JSON <see cref="String" /> that represents the specified object.
        /// </returns>
        [DebuggerStepThrough]
        public static string ToString(object obj)
        {
            return JsonConvert.SerializeObject(obj, Formatting.None, Settings).ToString();
        }
    }
}
