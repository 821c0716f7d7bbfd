/*
 * Shapes one partner record for XML: company and contact names, addresses, phones, bank and tax
 * data, pricing, flags, notes and group data. Each property maps to a child element of the same
 * name. Every text field, including ID, is a string, so no number parsing happens during
 * deserialization.
 */
using System;
using System.Xml.Serialization;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    [XmlType(AnonymousType = true)]
    public class Partner
    {
        public string ID { get; set; }

        public string GombaID { get; set; }

        public string Code { get; set; }

        public string Company { get; set; }

        public string Company2 { get; set; }

        public string MOL { get; set; }

        public string MOL2 { get; set; }

        public string City { get; set; }

        public string City2 { get; set; }

        public string Address { get; set; }

        public string Address2 { get; set; }

        public string Phone { get; set; }

        public string Phone2 { get; set; }

        public string Fax { get; set; }

        public string eMail { get; set; }

        public string TaxNo { get; set; }

        public string Bulstat { get; set; }

        public string BankName { get; set; }

        public string BankCode { get; set; }

        public string BankAcct { get; set; }

        public string BankVATName { get; set; }

        public string BankVATCode { get; set; }

        public string BankVATAcct { get; set; }

        public int PriceGroup { get; set; }

        public double Discount { get; set; }

        public int Type { get; set; }

        public bool IsVeryUsed { get; set; }

        public int UserID { get; set; }

        /// <summary>
        /// UserRealTime is a DateTime, so XmlSerializer expects its value in the standard XML
        /// date-time format.
        /// </summary>
        public DateTime UserRealTime { get; set; }

        public bool Deleted { get; set; }

        public string CardNumber { get; set; }

        public string Note1 { get; set; }

        public string Note2 { get; set; }

        public int PaymentDays { get; set; }

        public int GroupID { get; set; }

        public string PartnerGroupPath { get; set; }
    }
}
