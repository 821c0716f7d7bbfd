/*
 * Serializes the ID pairs that ImportManager.SynchronizeIds sends, each as a repeated SyncId
 * element directly under the root.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class SyncIds
    {
        private SyncId[] syncIds;

        [XmlElement("SyncId")]
        public SyncId[] IdArray
        {
            // Never returns null, so an empty set of pairs serializes as a root element with no
            // children.
            get
            {
                if (this.syncIds == null)
                    this.syncIds = new SyncId[0];
                return this.syncIds;
            }
            set
            {
                if (this.syncIds == value)
                    return;
                this.syncIds = value;
            }
        }
    }
}
