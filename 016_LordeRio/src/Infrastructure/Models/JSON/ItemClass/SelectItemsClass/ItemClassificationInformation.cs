/*
 * Maps one entry of a classification list between the JSON keys itemClsCd and itemClsNm and two
 * string properties, through DataContract serialization.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass
{
    /// <summary>
    /// One item classification.
    /// </summary>
    [DataContract]
    public class ItemClassificationInformation
    {
        [DataMember(Name = "itemClsCd")]
        public string ItemClassificationCode { get; set; }

        [DataMember(Name = "itemClsNm")]
        public string ItemClassificationName { get; set; }
    }
}
