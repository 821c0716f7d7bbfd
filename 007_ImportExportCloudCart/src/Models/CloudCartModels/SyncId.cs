/*
 * Holds one pairing of a Telbebex good ID with its CloudCart ID, as sent by SynchronizeIds.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class SyncId
    {
        public int TelbebexId { get; set; }
        public int CloudCartId { get; set; }
    }
}
