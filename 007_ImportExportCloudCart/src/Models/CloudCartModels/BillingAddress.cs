/*
 * Maps a CloudCart billing address to strings, one per named XML element.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class BillingAddress
    {
        [XmlElement("country")]
        public string Country { get; set; }

        [XmlElement("state")]
        public string State { get; set; }

        [XmlElement("city")]
        public string City { get; set; }

        /// <summary>
        /// The street value uses an element named steet, so the XML must use that exact name.
        /// </summary>
        [XmlElement("steet")]
        public string Street { get; set; }

        [XmlElement("post_code")]
        public string Post_code { get; set; }

        [XmlElement("phone")]
        public string Phone { get; set; }
    }
}
