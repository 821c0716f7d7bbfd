/*
 * Reads a message with text and status elements; the status is parsed into MessageStatus by member
 * name.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Message
    {
        [XmlElement("text")]
        public string Text { get; set; }

        [XmlElement("status")]
        public MessageStatus Status { get; set; }
    }
}
