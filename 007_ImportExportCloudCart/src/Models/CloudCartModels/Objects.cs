/*
 * Wraps repeated Object elements. Unlike the other wrappers, ObjsArr has no empty-array fallback,
 * so it stays null when nothing was set.
 */
using System;
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Objects
    {
        private Object[] objsArr;

        [XmlElement("Object")]
        public Object[] ObjsArr
        {
            get
            {
                return objsArr;
            }
            set
            {
                objsArr = value;
            }
        }
    }
}
