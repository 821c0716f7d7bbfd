/*
 * Reports to the controller what became of one imported item. The task code, declaration date and
 * item sequence pick the item out, under the same keys as SelectImportItemsDto. The status, with
 * the item classification and item code, records how the item was taken in.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Imports.UpdateImportItems
{
    /// <summary>
    /// An imported item's status, with the item it is taken in as.
    /// </summary>
    [DataContract]
    public class UpdateImportItemRequest
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "taskCd")]
        public string TaskCode { get; set; }

        [DataMember(Name = "dclDe")]
        public string DeclarationDate { get; set; }

        [DataMember(Name = "itemSeq")]
        public uint? ItemSequence { get; set; }

        [DataMember(Name = "hsCd")]
        public string HSCode { get; set; }

        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemCd")]
        public string ItemCode { get; set; }

        [DataMember(Name = "imptItemSttsCd")]
        public string ImportItemStatusCode { get; set; }

        [DataMember(Name = "remark")]
        public string Remark { get; set; }

        /// <summary>
        /// Only the modifier is sent, not a registrant, and its name comes before its id here.
        /// </summary>
        [DataMember(Name = "modrNm")]
        public string ModifierName { get; set; }

        [DataMember(Name = "modrId")]
        public string ModifierId { get; set; }
    }

    [DataContract]
    public class UpdateImportItemResponse : ResponseBase
    {
    }
}
