/*
 * Wraps an array of Good together with three flags for XML transfer. Each good is a repeated Good
 * element directly under the wrapper. GoodsArr never returns null: when nothing was set, it
 * creates and keeps an empty array, so callers can loop without a null check.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Goods
    {
        private Good[] goods;

        private CompareBy compareBy;

        private bool isLast;

        private bool isFirst;

        [XmlElement("Good")]
        public Good[] GoodsArr
        {
            get
            {
                if (goods == null)
                    goods = new Good[0];
                return goods;
            }
            set
            {
                if (goods != value)
                    goods = value;
            }
        }

        /// <summary>
        /// CompareBy, IsLast and IsFirst are plain values serialized as elements of the same names.
        /// </summary>
        [XmlElement("CompareBy")]
        public CompareBy CompareBy
        {
            get
            {
                return compareBy;
            }
            set
            {
                compareBy = value;
            }
        }

        [XmlElement("IsLast")]
        public bool IsLast
        {
            get
            {
                return isLast;
            }
            set
            {
                isLast = value;
            }
        }

        [XmlElement("IsFirst")]
        public bool IsFirst
        {
            get
            {
                return isFirst;
            }
            set
            {
                isFirst = value;
            }
        }

       
    }
}
