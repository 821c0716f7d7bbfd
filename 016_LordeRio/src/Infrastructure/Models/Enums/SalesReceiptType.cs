/*
 * Sales receipt kinds, numbered 10 and 11 rather than from 1.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum SalesReceiptType
    {
        [Description("Sale")]
        Sale = 10,

        [Description("Refund")]
        Refund = 11
    }
}
