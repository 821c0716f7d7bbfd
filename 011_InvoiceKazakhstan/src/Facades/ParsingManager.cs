using System.IO;
using System.Xml.Serialization;
using InvoiceKazakhstan.Models;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>
    /// Reads the documents that the services send as XML text (invoiceBody, sntBody, uFormBody)
    /// and writes the XML text of what is signed.
    /// </summary>
    internal static class ParsingManager
    {
        private static T FromXml<T>(string body)
        {
            using (var reader = new StringReader(body))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }

        internal static string ToXml<T>(T document)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, document);
                return writer.ToString();
            }
        }

        internal static InvoiceV2 getInvoiceFromBodyString(string invoiceBody) { return FromXml<InvoiceV2>(invoiceBody); }
        internal static SntV1 getSntFromBodyString(string sntBody) { return FromXml<SntV1>(sntBody); }
        internal static UFormV1 getUFormFromBodyString(string uFormBody) { return FromXml<UFormV1>(uFormBody); }

        /// <summary>The text that is signed for a request: the request written as XML.</summary>
        internal static string GenerateSignedData<T>(T request) { return ToXml(request); }
    }
}
