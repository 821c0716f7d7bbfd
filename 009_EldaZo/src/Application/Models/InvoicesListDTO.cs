/*
 * JSON shapes read through Newtonsoft.Json. The list envelope's count and documents keys fill
 * InvoicesListDTO, and each document becomes an InvoiceDocumentDTO with an id, a number, a date, a
 * related number, the two parties and a location.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace EldaZo.Application.Models
{
    public class InvoicesListDTO
    {
        [JsonProperty("count")]
        public int Count { get; set; }
        [JsonProperty("documents")]
        public List<InvoiceDocumentDTO> Documents { get; set; }
    }

    public class InvoiceDocumentDTO
    {
        [JsonProperty("documentId")]
        public string DocumentId { get; set; }
        [JsonProperty("documentNumber")]
        public string DocumentNumber { get; set; }
        /// <summary>
        /// Newtonsoft parses this into a non-nullable DateTime. A missing key leaves
        /// DateTime.MinValue, while a JSON null makes deserialization throw.
        /// </summary>
        [JsonProperty("documentDate")]
        public DateTime DocumentDate { get; set; }
        [JsonProperty("relatedDocumentNumber")]
        public string RelatedDocumentNumber { get; set; }
        [JsonProperty("issuer")]
        public string Issuer { get; set; }
        [JsonProperty("recipient")]
        public string Recipient { get; set; }
        [JsonProperty("location")]
        public string Location { get; set; }
    }
}
