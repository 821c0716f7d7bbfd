/*
 * Tax category codes for three tax regimes, one enum each. Members carry letter names with display
 * text, and the same letter can mean different categories: B is Turnover Tax in TaxTypeRW but
 * Non-VAT Goods in TaxTypeZM.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum TaxTypeRW
    {
        [Description("VAT")]
        A = 1,

        [Description("Turnover Tax")]
        B = 2,

        [Description("Exemption")]
        C = 3,

        [Description("Out of Scope")]
        D = 4
    }

    /// <summary>
    /// Here C is split into C1 to C3, so D takes value 6 instead of the 4 it has in TaxTypeRW.
    /// </summary>
    public enum TaxTypeZM
    {
        [Description("VAT")]
        A = 1,

        [Description("Non-VAT Goods")]
        B = 2,

        [Description("Excise Goods")]
        C1 = 3,

        [Description("Non-VAT Services")]
        C2 = 4,

        [Description("Export")]
        C3 = 5,

        [Description("Out of Scope")]
        D = 6
    }

    /// <summary>
    /// Only this enum puts rates in its display text, such as 16.0% for A; the numeric value is
    /// just the position 1 to 5.
    /// </summary>
    public enum TaxTypeKE
    {
        [Description("16.0% VAT(Standard Rate)")]
        A = 1,

        [Description("8.0% Non VAT(Non VAT)")]
        B = 2,

        [Description("0% VAT(Zero Rate)")]
        C = 3,

        [Description("Exempt(Exempted Goods/Taxable Services)")]
        D = 4,

        [Description("8.0% Excise(Excisable Goods/Finance Bill)")]
        E = 5
    }
}
