/*
 * Wraps the repeated Operation elements of a response. OperArray is never null, because an unset
 * array is replaced by an empty one on first read and kept.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Operations
    {
        private Operation[] operArray;

        [XmlElement("Operation")]
        public Operation[] OperArray
        {
            get
            {
                if (operArray == null)
                    operArray = new Operation[0];
                return operArray;
            }
            set
            {
                if (operArray != value)
                    operArray = value;
            }
        }
    }
}
