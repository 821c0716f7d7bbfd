/*
 * Holds a customer's name and email, serialized under the property names.
 */
using System.Xml.Serialization;
using ImportExportCloudCart.Models.CloudCartModels;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Customer
    {
        public string Name { get; set; }

        public string Email { get; set; }
    }
}
