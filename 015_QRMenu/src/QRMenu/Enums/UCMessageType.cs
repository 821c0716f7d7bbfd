/*
 * Message types; UnknownMessage is value 0, the default, and Json.NET writes each by name.
 */
using Newtonsoft.Json.Converters;
using Newtonsoft.Json;

namespace QRMenu.Enums
{
    [JsonConverterAttribute(typeof(StringEnumConverter))]
    public enum UCMessageType
    {
        UnknownMessage,
        Order,
        OrderForHome,
        CallWaiter,
        PaymentWithCard,
        PaymentCash
    }
}
