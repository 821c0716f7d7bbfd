/*
 * States a transaction can be in, numbered 1 to 6, with display text in Description attributes.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum TransactionProgress
    {
        [Description("Waiting for approval")]
        WaitForApproval = 1,

        [Description("Approved")]
        Approved = 2,

        /// <summary>
        /// CancelRequested (3) is a state of its own, separate from Canceled (4).
        /// </summary>
        [Description("Cancel requested")]
        CancelRequested = 3,

        [Description("Canceled")]
        Canceled = 4,

        [Description("Refunded")]
        Refunded = 5,

        [Description("Transferred")]
        Transferred = 6
    }
}
