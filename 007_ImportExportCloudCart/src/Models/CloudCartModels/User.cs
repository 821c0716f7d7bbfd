/*
 * Holds one user record: card number, code, names, password, level, group data and flags. Each
 * property maps to a child element of the same name.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class User
    {
        public string CardNumber { get; set; }

        public string Code { get; set; }

        public bool Deleted { get; set; }

        public int ID { get; set; }

        public bool IsVeryUsed { get; set; }

        public string Name { get; set; }

        public string Name2 { get; set; }

        public string Password { get; set; }

        public int UserLevel { get; set; }

        public int GroupID { get; set; }

        public string GroupPath { get; set; }
    }
}
