/*
 * Holds a shipping address whose properties map to lowercase XML elements, with post_code for the
 * postal code. Street is read from the element named steet.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class ShippingAddress
    {
        [XmlElement("country")]
        public string Country { get; set; }

        [XmlElement("state")]
        public string State { get; set; }

        [XmlElement("city")]
        public string City { get; set; }

        [XmlElement("steet")]
        public string Street { get; set; }

        [XmlElement("post_code")]
        public string Post_code { get; set; }

        [XmlElement("phone")]
        public string Phone { get; set; }
    }
}
