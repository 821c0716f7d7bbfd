/*
 * Wraps repeated OperationUSN elements with the same empty-array fallback as Operations. Unlike
 * the other wrappers, it has no XmlType attribute and so is not marked as an anonymous type.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class OperationsUSN
    {
        private OperationUSN[] operationsUSNArr;

        [XmlElement("OperationUSN")]
        public OperationUSN[] OperationsUSNArr
        {
            get
            {
                if (operationsUSNArr == null)
                    operationsUSNArr = new OperationUSN[0];
                return operationsUSNArr;
            }
            set
            {
                if (operationsUSNArr != value)
                    operationsUSNArr = value;
            }
        }
    }
}
