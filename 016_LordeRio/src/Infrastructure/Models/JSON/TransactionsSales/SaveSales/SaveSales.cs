using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.TransactionsSales.SaveSales
{
    /// <summary>
    /// A sale (nothing in the part sends one).
    /// </summary>
    [DataContract]
    public class SaveSalesRequest
    {
    }

    [DataContract]
    public class SaveSalesResponse : ResponseBase
    {
    }
}
