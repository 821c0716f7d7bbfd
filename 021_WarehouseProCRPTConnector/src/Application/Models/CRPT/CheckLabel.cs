using Newtonsoft.Json;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    /// <summary>
    /// CheckLabel variation
    /// </summary>
    public class CheckLabel
    {
        /// <summary>
        /// CheckLabel Labels in array/bulk
        /// </summary>
        public string[] Labels { get; set; }
    }
}
