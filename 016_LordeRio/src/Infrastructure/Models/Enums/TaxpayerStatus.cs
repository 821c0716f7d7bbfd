/*
 * Taxpayer status: A is active (1) and D is deactivated (2).
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum TaxpayerStatus
    {
        [Description("Active")]
        A = 1,

        [Description("Deactivated")]
        D = 2
    }
}
