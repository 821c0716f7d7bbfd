/*
 * Model of a location with code, names, price group, group and deletion flag. Inside this
 * namespace its name hides System.Object, so Object here means this class even with using System.
 */
using System;
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Object
    {
        public int ID { get; set; }

        public string Code { get; set; }

        public string Name { get; set; }

        public string Name2 { get; set; }

        public bool IsVeryUsed { get; set; }

        public int PriceGroup { get; set; }

        public bool Deleted { get; set; }

        public int GroupID { get; set; }

        public string GroupPath { get; set; }
    }
}
