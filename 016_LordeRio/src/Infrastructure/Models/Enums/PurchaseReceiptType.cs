/*
 * Marks a purchase receipt as a purchase (1) or a refund (2).
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum PurchaseReceiptType
    {
        [Description("Purchase")]
        Purchase = 1,

        [Description("Refund")]
        Refund = 2
    }
}
