/*
 * Wraps a StockInOutType that the controller receives as its number, so a member valued 11 gives
 * "11"; instances are made only by Create.
 */
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A StockInOutType as the controller codes it.</summary>
    public class StockInOutTypeValueObject : EnumValueObject<StockInOutTypeValueObject, StockInOutType>
    {
        private StockInOutTypeValueObject(StockInOutType value) : base(value)
        {
        }

        public static StockInOutTypeValueObject Create(StockInOutType value)
        {
            return new StockInOutTypeValueObject(value);
        }
    }
}
