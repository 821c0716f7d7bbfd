/*
 * Holds the classification list under itemClsList. When that key is absent, the list stays null
 * rather than empty.
 */
using System.Runtime.Serialization;
using System.Collections.Generic;

namespace LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass
{
    [DataContract]
    public class ItemClassResponseData
    {
        /// <summary>상품분류 목록</summary>
        [DataMember(Name = "itemClsList")]
        public List<ItemClassificationInformation> ItemClassList { get; set; }
    }
}
