using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.Dto
{
    /// <summary>
    /// An imported item that customs declared for the taxpayer (a task), as the controller lists
    /// it; dates are "yyyyMMdd".
    /// </summary>
    [DataContract]
    public class SelectImportItemsDto
    {
        [DataMember(Name = "taskCd")]
        public string TaskCode { get; set; }

        [DataMember(Name = "dclDe")]
        public string DeclarationDate { get; set; }

        [DataMember(Name = "itemSeq")]
        public uint? ItemSequence { get; set; }

        [DataMember(Name = "hsCd")]
        public string HSCode { get; set; }

        [DataMember(Name = "itemNm")]
        public string ItemName { get; set; }

        [DataMember(Name = "pkg")]
        public decimal? Package { get; set; }
    }
}
