using System.Collections.Generic;

namespace WarehouseProCRPTConnector.Application.Models.CRPT
{
    public class CodesCheck
    {
        /// <summary>
        /// List of codes for checking
        /// </summary>
        public List<string> codes { set; get; }
    }
}
