using System.IO;
using System.Xml.Serialization;

namespace TelbebexUtilityCenter.Managers
{
    /// <summary>Objects to XML text and back (XmlSerializer).</summary>
    public static class XML
    {
        public static string Serialize<T>(T value)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }

        public static T Deserialize<T>(string xml)
        {
            using (var reader = new StringReader(xml))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }
    }
}
