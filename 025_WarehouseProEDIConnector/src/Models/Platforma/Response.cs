/*
 * Newtonsoft.Json response shapes from the Platforma operator: the sign-in token or error, a
 * document-list error, and subscriber companies. It also holds document flows with their invoices,
 * and the user IDs in NewUserModel and SubscriberJoinModel. Several shapes differ from the
 * Models.Data types the app lists by, such as long against string IDs and decimal? against double?
 * sums, so mapping code must convert them.
 */
using System;
using Newtonsoft.Json;

namespace WarehouseProEDIConnector.Models.Platforma.Response
{
    public class AuthSuccessModel
    {
        [JsonProperty("access_token")] public string AccessToken { get; set; }
        [JsonProperty("expires_in")] public int ExpiresIn { get; set; }
    }

    public class AuthErrorModel
    {
        [JsonProperty("error_description")] public string ErrorDescription { get; set; }
    }

    public class GetDocumentsErrorModel
    {
        [JsonProperty("message")] public string Message { get; set; }
    }

    public class Person
    {
        [JsonProperty("first")] public string First { get; set; }
        [JsonProperty("middle")] public string Middle { get; set; }
        [JsonProperty("last")] public string Last { get; set; }
    }

    /// <summary>A subscriber: Type LE, SP or ExSP; Details.Name is text, or a person object.</summary>
    public class CompanyModel
    {
        [JsonProperty("id")] public long ID { get; set; }
        [JsonProperty("gid")] public string GID { get; set; }
        [JsonProperty("type")] public string Type { get; set; }
        [JsonProperty("details")] public CompanyDetails Details { get; set; }
    }

    public class CompanyDetails
    {
        /// <summary>
        /// Name is read as object. Newtonsoft.Json gives a string for a JSON string and a JObject
        /// for a JSON object, as when the subscriber is a sole trader named as a person, so readers
        /// must test its type before using it.
        /// </summary>
        [JsonProperty("name")] public object Name { get; set; }
        [JsonProperty("inn")] public string INN { get; set; }
        [JsonProperty("kpp")] public string KPP { get; set; }
        [JsonProperty("ogrn")] public string OGRN { get; set; }
        [JsonProperty("address")] public CompanyAddress Address { get; set; }
    }

    public class CompanyAddress
    {
        [JsonProperty("zip")] public string ZIP { get; set; }
        /// <summary>
        /// State is text here, unlike the int? State of SAddress.
        /// </summary>
        [JsonProperty("state")] public string State { get; set; }
        [JsonProperty("city")] public string City { get; set; }
        [JsonProperty("district")] public string District { get; set; }
        [JsonProperty("settlement")] public string Settlement { get; set; }
        [JsonProperty("street")] public string Street { get; set; }
        [JsonProperty("house")] public string House { get; set; }
        [JsonProperty("building")] public string Building { get; set; }
        [JsonProperty("apartment")] public string Apartment { get; set; }
    }

    /// <summary>A document of a flow, with its child documents (Slaves).</summary>
    public class DocumentFlowModel
    {
        /// <summary>
        /// ID is a long here, while DocumentModel.ID is a string.
        /// </summary>
        [JsonProperty("id")] public long ID { get; set; }
        [JsonProperty("type")] public string Type { get; set; }
        [JsonProperty("status")] public string Status { get; set; }
        [JsonProperty("file_id")] public string FileId { get; set; }
        [JsonProperty("sender")] public Sender Sender { get; set; }
        [JsonProperty("created")] public DateTime Created { get; set; }
        [JsonProperty("invoice")] public InvoiceInfo Invoice { get; set; }
        /// <summary>
        /// Slaves uses this same type, so a flow can nest child documents to any depth. It stays
        /// null when the key is absent.
        /// </summary>
        [JsonProperty("slaves")] public DocumentFlowModel[] Slaves { get; set; }
    }

    public class Sender
    {
        [JsonProperty("id")] public string ID { get; set; }
    }

    public class InvoiceInfo
    {
        [JsonProperty("seller")] public Buyer Seller { get; set; }
        [JsonProperty("buyer")] public Buyer Buyer { get; set; }
        /// <summary>
        /// Sum and Vat are decimal?, null when the key is absent or null, while Models.Data.Invoice
        /// holds double?.
        /// </summary>
        [JsonProperty("sum")] public decimal? Sum { get; set; }
        [JsonProperty("vat")] public decimal? Vat { get; set; }
        [JsonProperty("date")] public string Date { get; set; }
        [JsonProperty("num")] public string Num { get; set; }
    }

    public class Buyer
    {
        [JsonProperty("inn")] public string Inn { get; set; }
        [JsonProperty("kpp")] public string Kpp { get; set; }
        [JsonProperty("type")] public string Type { get; set; }
        /// <summary>
        /// Like CompanyDetails.Name, this may arrive as a string or a JObject.
        /// </summary>
        [JsonProperty("name")] public object Name { get; set; }
    }

    public class NewUserModel
    {
        [JsonProperty("id")] public long ID { get; set; }
    }

    public class SubscriberJoinModel
    {
        /// <summary>
        /// The property is named userID in lower camel case, while the JSON key is user_id.
        /// </summary>
        [JsonProperty("user_id")] public long userID { get; set; }
    }
}
