using System;

namespace WarehouseProEDIConnector.Models.Data
{
    /// <summary>A document of the operator's inbox (or of the exchange folder) as MainForm lists it.</summary>
    public class DocumentModel
    {
        public string ID { get; set; }
        public string Type { get; set; }
        public string Status { get; set; }
        public string FileId { get; set; }
        public Recipient Sender { get; set; }
        public DateTime Created { get; set; }
        public string Acct { get; set; }
        public Invoice Invoice { get; set; }
    }

    public class Invoice
    {
        public Buyer Seller { get; set; }
        public string Date { get; set; }
        public double? Sum { get; set; }
        public double? Vat { get; set; }
    }

    /// <summary>A party of the invoice; Name is text, or a person as JSON for an entrepreneur.</summary>
    public class Buyer
    {
        public string Inn { get; set; }
        public string Kpp { get; set; }
        public string Type { get; set; }
        public object Name { get; set; }
        public Person Person { get; set; }
    }

    public class Person
    {
        public string First { get; set; }
        public string Middle { get; set; }
        public string Last { get; set; }
    }

    public class Recipient
    {
        public string ID { get; set; }
    }
}
