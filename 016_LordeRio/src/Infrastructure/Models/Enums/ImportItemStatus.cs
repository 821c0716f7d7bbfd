/*
 * Status of an imported item, numbered from 1, so the enum default 0 matches no member. The
 * Description attributes hold display text.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum ImportItemStatus
    {
        [Description("Unsent")]
        Unsent = 1,

        [Description("Waiting")]
        Waiting = 2,

        [Description("Approved")]
        Approved = 3,

        [Description("Canceled")]
        Cancelled = 4
    }
}
