using TelbebexUtilityCenter.Json.Converters;
using TelbebexUtilityCenter.Json;

namespace QRMenu.Enums
{
    /// <summary>
    /// Serialized by name, so the upper-case codes are the language values exchanged.
    /// </summary>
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
