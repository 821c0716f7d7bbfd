/*
 * Wraps user records as repeated User elements. Unlike Partners and SyncIds, the getter returns
 * null when no list has been set.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Users
    {
        private User[] usersArr;
        [XmlElement("User")]
        public User[] UsersArr
        {
            get
            {
                return this.usersArr;
            }
            set
            {
                this.usersArr = value;
            }
        }
    }
}
