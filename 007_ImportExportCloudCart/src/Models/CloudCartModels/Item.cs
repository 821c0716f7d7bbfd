/*
 * Describes one stock line for an object and a good: quantity, prices, lot data and total
 * quantity. Each property maps to a child element of the same name.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Item
    {
        public int ID { get; set; }

        public int ObjectID { get; set; }

        public int GoodID { get; set; }

        public double Qtty { get; set; }

        public double Price { get; set; }

        public double DiscountPrice { get; set; }

        public string Lot { get; set; }

        public int LotID { get; set; }

        public int LotOrder { get; set; }

        public string ObjectName { get; set; }

        public double TotalQtty { get; set; }
    }
}
