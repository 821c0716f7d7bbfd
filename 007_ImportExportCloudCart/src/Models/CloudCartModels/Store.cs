/*
 * Groups stock Item records, each written as a repeated Item element, with IsFirst and IsLast
 * flags.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Store
    {
        [XmlElement("Item")]
        public Item[] ItemsArr { get; set; }

        public bool IsLast { get; set; }

        public bool IsFirst { get; set; }
    }
}
