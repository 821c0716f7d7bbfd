/*
 * Holds the item records under itemList. When the key is absent, the list stays null.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Items.SelectItems
{
    [DataContract]
    public class ItemResponseData
    {
        /// <summary>상품 목록</summary>
        [DataMember(Name = "itemList")]
        public List<ItemInformation> ItemList { get; set; }
    }
}
