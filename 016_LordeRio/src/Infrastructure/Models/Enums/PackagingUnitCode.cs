/*
 * Lists the packaging units as enum members whose names are the codes and whose Description
 * attributes carry the display names that PackagingUnitCodes reads.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    /// <summary>
    /// Packaging units by their two-letter codes; NT (net) is the default of a new item.
    /// </summary>
    public enum PackagingUnitCode
    {
        /// <summary>
        /// Numbering starts at 1, so 0, the default of an unset value, matches no member. The rest
        /// count up in order and end with TU at 24, so inserting or reordering members changes
        /// their numbers.
        /// </summary>
        [Description("Ampoule")]
        AM = 1,

        [Description("Barrel")]
        BA,

        [Description("Bottlecrate")]
        BC,

        [Description("Bundle")]
        BE,

        [Description("Bag")]
        BG,

        [Description("Bucket")]
        BJ,

        [Description("Basket")]
        BK,

        [Description("Bale")]
        BL,

        [Description("Bottle")]
        BQ,

        [Description("Box")]
        BX,

        [Description("Can")]
        CA,

        [Description("Carton")]
        CT,

        [Description("Cylinder")]
        CY,

        [Description("Drum")]
        DR,

        [Description("Jar")]
        JR,

        [Description("Jerrycan")]
        JY,

        [Description("Net")]
        NT,

        [Description("Non-exterior packaging unit")]
        OU,

        [Description("Pallet")]
        PX,

        [Description("Reel")]
        RL,

        [Description("Roll")]
        RO,

        [Description("Sack")]
        SK,

        [Description("Tin")]
        TN,

        [Description("Tube")]
        TU
    }
}
