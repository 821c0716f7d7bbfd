/*
 * Callback kinds, serialized by Json.NET as names such as "GetOrder" rather than numbers.
 */
using Newtonsoft.Json.Converters;
using Newtonsoft.Json;

namespace QRMenu.Enums
{
    [JsonConverterAttribute(typeof(StringEnumConverter))]
    public enum Callback
    {
        Order,
        CheckBill,
        CallWaiter,
        PaymentWithCard,
        PaymentCash,
        GetNomenclatures,
        GetOrder,
        OrderForHome
    }
}
