/*
 * XmlSerializer shapes for a supplier invoice. Header holds the invoice number, date, document
 * type and currency, the buyer, seller and delivery parties, and an allowance block. Line
 * describes one invoiced article with its quantity, unit, prices with and without tax, and tax
 * data. Primitive members are parsed with invariant formats, so text that does not fit its numeric
 * or date type makes deserialization throw. A missing element leaves the type's default.
 */
using System;
using System.Xml.Serialization;

namespace EldaZo.Application.Models
{
    [XmlRoot(ElementName = "Buyer")]
    public class Buyer
    {

        /// <summary>
        /// Unlike the seller and delivery GLN strings, this GLN is a double, so the element must
        /// hold numeric text. Integer values up to 2^53, about 9e15, keep every digit.
        /// </summary>
        [XmlElement(ElementName = "GLN")]
        public double GLN { get; set; }

        [XmlElement(ElementName = "VAT")]
        public string VAT { get; set; }

        [XmlElement(ElementName = "Name")]
        public string Name { get; set; }
    }

    [XmlRoot(ElementName = "Seller")]
    public class Seller
    {

        [XmlElement(ElementName = "GLN")]
        public string GLN { get; set; }

        [XmlElement(ElementName = "VAT")]
        public string VAT { get; set; }

        [XmlElement(ElementName = "Name")]
        public string Name { get; set; }
    }

    [XmlRoot(ElementName = "Delivery")]
    public class Delivery
    {

        [XmlElement(ElementName = "GLN")]
        public string GLN { get; set; }

        [XmlElement(ElementName = "Name")]
        public string Name { get; set; }
    }

    [XmlRoot(ElementName = "AllowanceCharges")]
    public class AllowanceCharges
    {

        [XmlElement(ElementName = "Type")]
        public string Type { get; set; }

        [XmlElement(ElementName = "Method")]
        public string Method { get; set; }

        /// <summary>
        /// A missing Percent reads as 0, which cannot be told apart from an explicit zero.
        /// </summary>
        [XmlElement(ElementName = "Percent")]
        public double Percent { get; set; }

        [XmlElement(ElementName = "Reason")]
        public string Reason { get; set; }
    }

    [XmlRoot(ElementName = "Allowances")]
    public class Allowances
    {

        [XmlElement(ElementName = "AllowanceCharges")]
        public AllowanceCharges AllowanceCharges { get; set; }
    }

    [XmlRoot(ElementName = "Header")]
    public class Header
    {

        /// <summary>
        /// The XML element is named Invoice_number, unlike the property. The property can be
        /// renamed freely, but the attribute string must stay as it is.
        /// </summary>
        [XmlElement(ElementName = "Invoice_number")]
        public string InvoiceNumber { get; set; }

        /// <summary>
        /// Read in xsd:dateTime form, so ISO 8601 text parses while a culture-specific date format
        /// throws.
        /// </summary>
        [XmlElement(ElementName = "InvoiceDate")]
        public DateTime InvoiceDate { get; set; }

        [XmlElement(ElementName = "DocumentType")]
        public string DocumentType { get; set; }

        [XmlElement(ElementName = "Currency")]
        public string Currency { get; set; }

        [XmlElement(ElementName = "Buyer")]
        public Buyer Buyer { get; set; }

        [XmlElement(ElementName = "Seller")]
        public Seller Seller { get; set; }

        [XmlElement(ElementName = "Delivery")]
        public Delivery Delivery { get; set; }

        [XmlElement(ElementName = "Allowances")]
        public Allowances Allowances { get; set; }
    }

    [XmlRoot(ElementName = "Line")]
    public class Line
    {

        [XmlElement(ElementName = "LineNumber")]
        public int LineNumber { get; set; }

        [XmlElement(ElementName = "ArticleName")]
        public string ArticleName { get; set; }

        [XmlElement(ElementName = "ArticleType")]
        public string ArticleType { get; set; }

        [XmlElement(ElementName = "Invoiced")]
        public string Invoiced { get; set; }

        [XmlElement(ElementName = "SupplierItemCode")]
        public string SupplierItemCode { get; set; }

        [XmlElement(ElementName = "QuantityInvoice")]
        public double QuantityInvoice { get; set; }

        [XmlElement(ElementName = "UnitOfMeasure")]
        public string UnitOfMeasure { get; set; }

        [XmlElement(ElementName = "UnitPrice")]
        public double UnitPrice { get; set; }

        [XmlElement(ElementName = "TotalPriceNoTax")]
        public double TotalPriceNoTax { get; set; }

        [XmlElement(ElementName = "TotalPriceNoTaxNoALC")]
        public double TotalPriceNoTaxNoALC { get; set; }

        [XmlElement(ElementName = "TaxType")]
        public string TaxType { get; set; }

        [XmlElement(ElementName = "TaxReason")]
        public string TaxReason { get; set; }

        /// <summary>
        /// This is an integer, so a rate written with a fraction such as 20.00 fails to parse.
        /// TaxRate on the catalogue line is a double and accepts it.
        /// </summary>
        [XmlElement(ElementName = "TaxRate")]
        public int TaxRate { get; set; }

        [XmlElement(ElementName = "TotalPriceIncludingTax")]
        public double TotalPriceIncludingTax { get; set; }

        /// <summary>
        /// An absent ReferenceLine element yields 0.
        /// </summary>
        [XmlElement(ElementName = "ReferenceLine")]
        public int ReferenceLine { get; set; }

        /// <summary>
        /// XmlSerializer ignores internal members, so this value never comes from or goes to the
        /// XML. It stays 0 until assembly code sets it.
        /// </summary>
        internal int TelbebexGoodID { get; set; }
    }

}
