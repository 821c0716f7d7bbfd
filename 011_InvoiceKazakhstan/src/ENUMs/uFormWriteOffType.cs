/*
 * StringEnumConverter makes Json.NET write and read each write-off reason by its member name, such
 * as "THEFT", not by its number. The members' order therefore never shows in the JSON, and a name
 * the enum lacks fails the read.
 */
namespace InvoiceKazakhstan.ENUMs
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Converters;

    /// <summary>The reasons a UForm writes goods off the virtual warehouse.</summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum uFormWriteOffType
    {
        MANUFACTURE, DAMAGE, RECYCLING, RECLAMATION, LOSS, THEFT, NATURAL_DECREASE_IN_NORM, NATURAL_DECREASE_OVER_NORM,
        MISTAKE, SERVICE, TECHNICAL_NEEDS, MEDICAL_NEEDS, SOCIAL_PACKAGE, WRITE_OFF_BY_GUILTY, ACCOUNTING_FIXED_ASSETS,
        CONVERSION, COUPONS_OR_CARDS_PAYMENTS, SOLD_IN_RETAIL_OR_COUPONS, NO_REQUIREMENTS_FOR_SNT, IS_NOT_VSTORE, OTHER,
    }
}
