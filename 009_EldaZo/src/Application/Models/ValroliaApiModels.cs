/*
 * Json.NET data shapes for an article awaiting processing and for sale, payment, period-total and
 * buying events. JsonProperty attributes pin each member to a camelCase JSON key, so renaming a C#
 * property leaves the wire name unchanged. WaitingArticleDTO is public, while the sales types are
 * internal to this assembly.
 */
namespace EldaZo.Application.Models
{
    using Newtonsoft.Json;
    using System.Collections.Generic;

    #region "Nomenclatures"

    public class WaitingArticleDTO
    {
        /// <summary>
        /// Has no JsonProperty, so Json.NET uses the C# name ArticleLibraryId as the key unless the
        /// serializer settings apply a naming strategy.
        /// </summary>
        public string ArticleLibraryId { get; set; }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("subsysId")]
        public string SubsysId { get; set; }

        /// <summary>
        /// Typed as object, so Json.NET keeps whatever token arrives, such as a number, a string,
        /// null or a nested object, and callers must check its runtime type before use.
        /// </summary>
        [JsonProperty("mgbId")]
        public object MgbId { get; set; }

        [JsonProperty("ean")]
        public string Ean { get; set; }

        /// <summary>
        /// Extra EANs besides Ean; this stays null, not empty, when the JSON omits otherEans.
        /// </summary>
        [JsonProperty("otherEans")]
        public List<string> OtherEans { get; set; }

        [JsonProperty("categoryId")]
        public string CategoryId { get; set; }

        [JsonProperty("bundleUnit")]
        public string BundleUnit { get; set; }

        /// <summary>
        /// A double, so fractional bundle sizes such as 0.5 are kept as they are.
        /// </summary>
        [JsonProperty("bundleSize")]
        public double BundleSize { get; set; }
    }

    #endregion

    #region "Sales"    

    /// <summary>
    /// Carries a category's sale value for a date, with internal visibility keeping it inside this
    /// assembly.
    /// </summary>
    internal class AggregatedCategorySaleEventDTO
    {
        [JsonProperty("categoryName")]
        public string categoryName { get; set; }

        [JsonProperty("categoryCode")]
        public string categoryCode { get; set; }

        [JsonProperty("categoryValue")]
        public double categoryValue { get; set; }

        /// <summary>
        /// Kept as a string rather than DateTime, so the model itself enforces no date format.
        /// </summary>
        [JsonProperty("saleDate")]
        public string saleDate { get; set; }

        [JsonProperty("categoryId")]
        public string categoryId { get; set; }

        /// <summary>
        /// categoryId and valroliaCategoryId are kept side by side, so that the local category id and
        /// the chain's category id travel together.
        /// </summary>
        [JsonProperty("valroliaCategoryId")]
        public string valroliaCategoryId { get; set; }
    }

    internal class AggregatedPaymentTypeSaleEventDTO
    {
        [JsonProperty("paymentId")]
        public string paymentId { get; set; }

        /// <summary>
        /// A double, so sums of many payments can show binary rounding; for example, 0.1 + 0.2
        /// gives 0.30000000000000004.
        /// </summary>
        [JsonProperty("paymentValueGsp")]
        public double paymentValueGsp { get; set; }

        [JsonProperty("saleDate")]
        public string saleDate { get; set; }
    }

    /// <summary>
    /// Totals for a product over the span from startDate to endDate, with the same fields and JSON
    /// names as BuyingEventDTO.
    /// </summary>
    internal class AggregatedQuartalSaleEventDTO
    {
        [JsonProperty("ean")]
        public string ean { get; set; }

        [JsonProperty("articleNumber")]
        public string articleNumber { get; set; }

        [JsonProperty("articleDescription")]
        public string articleDescription { get; set; }

        [JsonProperty("categoryName")]
        public string categoryName { get; set; }

        [JsonProperty("startDate")]
        public string startDate { get; set; }

        [JsonProperty("endDate")]
        public string endDate { get; set; }

        [JsonProperty("totalQuantity")]
        public double totalQuantity { get; set; }

        [JsonProperty("totalValue")]
        public double totalValue { get; set; }

        [JsonProperty("totalDiscountValue")]
        public double totalDiscountValue { get; set; }

        [JsonProperty("sourceProductId")]
        public string sourceProductId { get; set; }

        [JsonProperty("valroliaCategoryName")]
        public string valroliaCategoryName { get; set; }

        [JsonProperty("categoryId")]
        public string categoryId { get; set; }

        [JsonProperty("valroliaCategoryId")]
        public string valroliaCategoryId { get; set; }
    }

    /// <summary>
    /// Shares every field and JSON key with AggregatedQuartalSaleEventDTO, but the two are separate
    /// types, so a change to one does not carry over to the other.
    /// </summary>
    internal class BuyingEventDTO
    {
        [JsonProperty("ean")]
        public string ean { get; set; }

        [JsonProperty("articleNumber")]
        public string articleNumber { get; set; }

        [JsonProperty("articleDescription")]
        public string articleDescription { get; set; }

        [JsonProperty("categoryName")]
        public string categoryName { get; set; }

        [JsonProperty("startDate")]
        public string startDate { get; set; }

        [JsonProperty("endDate")]
        public string endDate { get; set; }

        [JsonProperty("totalQuantity")]
        public double totalQuantity { get; set; }

        [JsonProperty("totalValue")]
        public double totalValue { get; set; }

        [JsonProperty("totalDiscountValue")]
        public double totalDiscountValue { get; set; }

        [JsonProperty("sourceProductId")]
        public string sourceProductId { get; set; }

        [JsonProperty("valroliaCategoryName")]
        public string valroliaCategoryName { get; set; }

        [JsonProperty("categoryId")]
        public string categoryId { get; set; }

        [JsonProperty("valroliaCategoryId")]
        public string valroliaCategoryId { get; set; }
    }

    /// <summary>
    /// One sold item on a receipt, with receiptId linking the lines of one receipt and the date and
    /// time held as separate strings.
    /// </summary>
    internal class SaleEventDTO
    {
        [JsonProperty("ean")]
        public string ean { get; set; }

        [JsonProperty("sourceProductId")]
        public string sourceProductId { get; set; }

        [JsonProperty("articleNumber")]
        public string articleNumber { get; set; }

        [JsonProperty("articleDescription")]
        public string articleDescription { get; set; }

        [JsonProperty("categoryName")]
        public string categoryName { get; set; }

        [JsonProperty("valroliaCategoryName")]
        public string valroliaCategoryName { get; set; }

        [JsonProperty("saleTime")]
        public string saleTime { get; set; }

        [JsonProperty("saleDate")]
        public string saleDate { get; set; }

        /// <summary>
        /// A plain double, so this type does not fix whether twenty percent arrives as 20 or as
        /// 0.2.
        /// </summary>
        [JsonProperty("vatPercentage")]
        public double vatPercentage { get; set; }

        [JsonProperty("quantity")]
        public double quantity { get; set; }

        [JsonProperty("receiptValue")]
        public double receiptValue { get; set; }

        [JsonProperty("totalDiscountValue")]
        public double totalDiscountValue { get; set; }

        [JsonProperty("receiptId")]
        public string receiptId { get; set; }

        [JsonProperty("unitOfMeasure")]
        public string unitOfMeasure { get; set; }

        /// <summary>
        /// JsonIgnore leaves this out of both writing and reading, so it exists only in memory and
        /// is 0 after deserialization.
        /// </summary>
        [JsonIgnore]
        public double itemSellingPrice { get; set; }

        [JsonProperty("categoryId")]
        public string categoryId { get; set; }

        [JsonProperty("valroliaCategoryId")]
        public string valroliaCategoryId { get; set; }
    }

    #endregion
}
