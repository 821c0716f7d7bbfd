using System;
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

        /// <summary>The object of the XML text; default (null) when the text is no such object.</summary>
        public static T Deserialize<T>(string xml)
        {
            try
            {
                using (var reader = new StringReader(xml))
                    return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
            catch (InvalidOperationException)
            {
                return default(T);
            }
        }
    }
}
