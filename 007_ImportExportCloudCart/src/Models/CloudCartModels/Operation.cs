/*
 * Model of one CloudCart order: number and unique code, partner, date held as a double, validity,
 * payment, delivery price, status, items, customer and both addresses. Most elements use the
 * property names; the two addresses use Billing_address and Shipping_address.
 */
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Operation
    {
        public int DocumentNumber { get; set; }

        public string DocumentUniqueCode { get; set; }

        public string PartnerID { get; set; }

        public double Date { get; set; }

        public bool IsValid { get; set; }

        public int InvalidDocumentNumber { get; set; }

        public int PaymentMethod { get; set; }

        public double DeliveryPrice { get; set; }

        public Status OrderStatus { get; set; }

        public OperationItems OperationItems { get; set; }

        public Customer Customer { get; set; }

        [XmlElement("Billing_address")]
        public BillingAddress Billing_Address { get; set; }

        [XmlElement("Shipping_address")]
        public ShippingAddress Shipping_Address { get; set; }
    }
}
