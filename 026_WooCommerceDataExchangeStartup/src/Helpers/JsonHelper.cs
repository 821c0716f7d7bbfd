using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WooCommerceDataExchange.Helpers
{
    /// <summary>
    /// Json Helper: json data to entity object.
    ///    var order = JsonHelper.ToClass<OrderModel>(jsonData);
    /// </summary>
    internal sealed class JsonHelper
    {
        /// <summary>
        /// Null, empty or invalid input, or text that is not an object or an array, gives
        /// default(T) instead of throwing.
        /// </summary>
        public static T ToClass<T>(string data, JsonSerializerSettings jsonSettings = null)
        {
            if (string.IsNullOrEmpty(data)) return default(T);
            string text = data.Trim();
            if (!(text.StartsWith("{") && text.EndsWith("}")) && !(text.StartsWith("[") && text.EndsWith("]"))) return default(T);
            try
            {
                JToken.Parse(text);
            }
            catch (JsonReaderException)
            {
                return default(T);
            }
            return JsonConvert.DeserializeObject<T>(text, jsonSettings);
        }
    }
}
