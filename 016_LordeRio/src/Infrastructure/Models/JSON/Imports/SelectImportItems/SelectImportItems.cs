/*
 * Asks for imported items by taxpayer, branch and last request date, and reads the reply's "data"
 * object, whose "itemList" holds one SelectImportItemsDto per item.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using LordeRio.Infrastructure.Models.Dto;

namespace LordeRio.Infrastructure.Models.JSON.Imports.SelectImportItems
{
    /// <summary>
    /// Imported items declared for the branch since the last request.
    /// </summary>
    [DataContract]
    public class ImportItemRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "lastReqDt")]
        public string LastRequestDate { get; set; }
    }

    [DataContract]
    public class ImportItemResponse : ResponseBase
    {
        /// <summary>
        /// Stays null when the reply has no "data" key, so readers of ItemList need to check it
        /// first.
        /// </summary>
        [DataMember(Name = "data")]
        public ImportItemResponseData Data { get; set; }
    }

    [DataContract]
    public class ImportItemResponseData
    {
        [DataMember(Name = "itemList")]
        public List<SelectImportItemsDto> ItemList { get; set; }
    }
}
