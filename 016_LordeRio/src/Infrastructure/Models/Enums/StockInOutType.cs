/*
 * Reasons stock comes in or goes out, split by value range: incoming kinds use 1 to 6 and outgoing
 * kinds use 11 to 16. No member takes 7 to 10.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum StockInOutType
    {
        #region Incoming
        [Description("BRIREVAN import")]
        ImportIn = 1,

        [Description("Supplier purchase")]
        PurchaseIn = 2,

        [Description("Refund or return")]
        ReturnIn = 3,

        /// <summary>
        /// StockMovementIn (4) and StockMovementOut (13) share the display text, as do AdjustmentIn
        /// (6) and AdjustmentOut (16), so the text alone does not give the direction.
        /// </summary>
        [Description("Stock movement")]
        StockMovementIn = 4,

        [Description("Processing")]
        ProcessingIn = 5,

        [Description("Stock correction")]
        AdjustmentIn = 6,
        #endregion

        #region Outcoming
        /// <summary>
        /// Every outgoing value is above 10, so comparing a value with 10 tells the two groups
        /// apart.
        /// </summary>
        [Description("Retail sale")]
        SaleOut = 11,

        [Description("Issue supplier refund")]
        ReturnOut = 12,

        [Description("Stock movement")]
        StockMovementOut = 13,

        [Description("Production Processing, raw materials usage")]
        ProcessingOut = 14,

        [Description("Discarding")]
        DiscardingOut = 15,

        [Description("Stock correction")]
        AdjustmentOut = 16
        #endregion
    }
}
