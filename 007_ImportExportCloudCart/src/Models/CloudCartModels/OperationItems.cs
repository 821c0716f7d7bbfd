/*
 * Wraps an order's repeated OperationItem elements. OpItems creates and keeps an empty array when
 * nothing was set, so an order with no items loops zero times.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class OperationItems
    {
        private OperationItem[] opItems;

        [XmlElement("OperationItem")]
        public OperationItem[] OpItems
        {
            get
            {
                if (opItems == null)
                    opItems = new OperationItem[0];
                return opItems;
            }
            set
            {
                if (opItems != value)
                    opItems = value;
            }
        }
    }
}
