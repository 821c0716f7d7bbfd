/*
 * Reasons a refund can be recorded for, numbered 1 to 13, with display text in Description
 * attributes.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum RefundReasonType
    {
        /// <summary>
        /// Values 1 to 5 cover goods that are short, missing, damaged, wasted or lacking raw
        /// material. Values 6 and 13 are general.
        /// </summary>
        [Description("Missing quantity")]
        MissingQuantity = 1,

        [Description("Missing item")]
        MissingItem = 2,

        [Description("Damaged")]
        Damaged = 3,

        [Description("Wasted")]
        Wasted = 4,

        [Description("Raw material shortage")]
        RawMaterialShortage = 5,

        [Description("Refund")]
        Refund = 6,

        /// <summary>
        /// Values 7 to 12 name errors in the document itself: buyer TIN or name, amount, quantity,
        /// items or tax type. The display text says buyer where member names say Customer.
        /// </summary>
        [Description("Wrong buyer Tin")]
        WrongCustomerTin = 7,

        [Description("Wrong buyer name")]
        WrongCustomerName = 8,

        [Description("Wrong amount, price")]
        WrongAmountPrice = 9,

        [Description("Wrong quantity")]
        WrongQuantity = 10,

        [Description("Wrong items")]
        WrongItems = 11,

        [Description("Wrong tax type")]
        WrongTaxType = 12,

        [Description("Other reason")]
        OtherReason = 13
    }
}
