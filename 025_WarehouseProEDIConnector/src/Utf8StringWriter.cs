/*
 * StringWriter that reports UTF-8 as its Encoding, so XML written through it declares UTF-8.
 */
using System.Text;
using System.IO;

namespace WarehouseProEDIConnector
{
    public class Utf8StringWriter : StringWriter
    {
        public override Encoding Encoding
        {
            get
            {
                return Encoding.UTF8;
            }
        }
    }
}
