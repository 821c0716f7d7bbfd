/*
 * Language codes, written to JSON as names such as "EN" rather than numbers.
 */
using Newtonsoft.Json.Converters;
using Newtonsoft.Json;

namespace QRMenu.Enums
{
    [JsonConverterAttribute(typeof(StringEnumConverter))]
    public enum lang
    {
        BG,
        RU,
        EN,
        RO,
        DE
    }
}
