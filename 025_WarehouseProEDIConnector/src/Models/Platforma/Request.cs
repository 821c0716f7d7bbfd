/*
 * Newtonsoft.Json request bodies for the Platforma operator: sign-in data, a new user with its
 * certificate, and a new company with its offer acceptance. It also holds the person-and-position
 * shapes of the notification, acceptance and rejection signature models. Every JSON key is fixed
 * by a JsonProperty attribute, so renaming a property leaves the wire format unchanged, but
 * changing an attribute changes it.
 */
using Newtonsoft.Json;

namespace WarehouseProEDIConnector.Models.Platforma.Request
{
    /// <summary>The signed sign-in data: a one-time nonce and the Unix time.</summary>
    public class AuthModel
    {
        [JsonProperty("nonce")] public string Nonce { get; set; }
        /// <summary>
        /// Ts is a string, so the caller must format the Unix time as text before setting it.
        /// </summary>
        [JsonProperty("ts")] public string Ts { get; set; }
    }

    public class Person
    {
        [JsonProperty("first")] public string First { get; set; }
        [JsonProperty("middle")] public string Middle { get; set; }
        [JsonProperty("last")] public string Last { get; set; }
    }

    public class NewUserModel
    {
        [JsonProperty("certificate")] public string Certificate { get; set; }
        [JsonProperty("user")] public User User { get; set; }
    }

    public class User
    {
        [JsonProperty("email")] public string Email { get; set; }
        [JsonProperty("full_name")] public Person FullName { get; set; }
        [JsonProperty("phone")] public string Phone { get; set; }
        [JsonProperty("position")] public string Position { get; set; }
        [JsonProperty("snils")] public string SNILS { get; set; }
    }

    public class NewCompanyModel
    {
        [JsonProperty("type")] public string Type { get; set; }
        [JsonProperty("details")] public NewCompanyDetails Details { get; set; }
        /// <summary>
        /// The property is spelled OFferAcceptance, but the JSON key is offer_acceptance
        /// regardless.
        /// </summary>
        [JsonProperty("offer_acceptance")] public OfferAcceptance OFferAcceptance { get; set; }
    }

    /// <summary>Name is the company's name, or a Person for a sole trader.</summary>
    public class NewCompanyDetails
    {
        /// <summary>
        /// Name is typed object, so Newtonsoft.Json writes whatever it holds: a string gives a JSON
        /// string, and a Person gives an object with first, middle and last keys.
        /// </summary>
        [JsonProperty("name")] public object Name { get; set; }
        [JsonProperty("inn")] public string INN { get; set; }
        [JsonProperty("kpp")] public string KPP { get; set; }
        [JsonProperty("ogrn")] public string OGRN { get; set; }
        [JsonProperty("tax_branch")] public string TaxBranch { get; set; }
        [JsonProperty("address")] public Address Address { get; set; }
    }

    public class Address
    {
        [JsonProperty("zip")] public string ZIP { get; set; }
        /// <summary>
        /// State is a string on the wire, while SAddress.State is an int?, so a value taken from
        /// SAddress must be converted to text here.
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

    /// <summary>The offer accepted: who accepts it and the base64 detached signature of the offer.</summary>
    public class OfferAcceptance
    {
        [JsonProperty("person")] public Person Person { get; set; }
        [JsonProperty("signature")] public string Signature { get; set; }
    }

    public class NotificationSignatureModel
    {
        [JsonProperty("person")] public Person Person { get; set; }
        [JsonProperty("position")] public string Position { get; set; }
    }

    public class AcceptanceSignatureModel
    {
        /// <summary>
        /// AcceptanceDate is plain text, so its format is whatever the caller writes.
        /// </summary>
        [JsonProperty("acceptance_date")] public string AcceptanceDate { get; set; }
        /// <summary>
        /// Name nests the person under the key value, while Signer and NotificationSignatureModel
        /// use person. The three shapes look alike but are not interchangeable.
        /// </summary>
        [JsonProperty("name")] public Name Name { get; set; }
    }

    public class Name
    {
        [JsonProperty("value")] public Person Value { get; set; }
        [JsonProperty("position")] public string Position { get; set; }
    }

    public class RejectionSignatureModel
    {
        [JsonProperty("reason")] public string Reason { get; set; }
        [JsonProperty("signer")] public Signer Signer { get; set; }
    }

    public class Signer
    {
        [JsonProperty("person")] public Person Person { get; set; }
        [JsonProperty("position")] public string Position { get; set; }
    }
}
