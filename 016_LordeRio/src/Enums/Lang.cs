/*
 * Five language codes with implicit values 0 to 4 in declaration order.
 */
namespace LordeRio.Enums
{
    public enum lang
    {
        BG,
        RU,
        EN,
        RO,
        DE
    }
}
