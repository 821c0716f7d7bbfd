/*
 * Transaction kinds numbered 1 to 4, with display text in Description attributes.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum TransactionType
    {
        /// <summary>
        /// The member named Copy displays as Budget Estimates.
        /// </summary>
        [Description("Budget Estimates")]
        Copy = 1,

        [Description("Normal")]
        Normal = 2,

        [Description("Proforma")]
        Proforma = 3,

        [Description("Training")]
        Training = 4
    }
}
