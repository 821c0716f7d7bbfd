/*
 * Payment methods numbered 1 to 7, each with display text in a Description attribute. Zero, the
 * enum default, matches no member.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum PaymentMethod
    {
        [Description("Cash")]
        Cash = 1,

        [Description("Credit")]
        Credit = 2,

        /// <summary>
        /// CashCredit is a value of its own. The enum has no Flags attribute, even though Cash |
        /// Credit also gives 1 | 2 = 3.
        /// </summary>
        [Description("Cash and Credit")]
        CashCredit = 3,

        [Description("Bank check")]
        BankCheck = 4,

        [Description("Debit or credit card")]
        DebitCreditCard = 5,

        [Description("Mobile money")]
        MobileMoney = 6,

        [Description("Other payment method")]
        Other = 7
    }
}
