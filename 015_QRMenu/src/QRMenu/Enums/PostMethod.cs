/*
 * Post method names, serialized by Json.NET as text like "sendTables", not integers.
 */
using Newtonsoft.Json.Converters;
using Newtonsoft.Json;

namespace QRMenu.Enums
{
    [JsonConverterAttribute(typeof(StringEnumConverter))]
    public enum PostMethod
    {
        sendGoods,
        sendGoodGroups,
        sendTables
    }
}
