using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Stock.SaveStockMaster
{
    /// <summary>
    /// An item's remaining stock (nothing in the part sends one).
    /// </summary>
    [DataContract]
    public class SaveStockMasterRequest
    {
    }

    [DataContract]
    public class SaveStockMasterResponse : ResponseBase
    {
    }
}
