/*
 * Wraps partner records so that each one is written as a repeated Partner element, with no
 * enclosing list element.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Partners
    {
        private Partner[] parnersArr;

        [XmlElement("Partner")]
        public Partner[] ParnersArr
        {
            // Never returns null: a missing list becomes an empty array on first read.
            get
            {
                if (this.parnersArr == null)
                    this.parnersArr = new Partner[0];
                return this.parnersArr;
            }
            set
            {
                if (this.parnersArr == value)
                    return;
                this.parnersArr = value;
            }
        }
    }
}
