/*
 * XmlSerializer shapes for a product catalogue document. DocumentProductCatalogue is the root and
 * holds a header, a lines block and a summary. The lines block repeats Line elements, and each one
 * wraps a single Line-Item. That item carries codes, description, category, unit, tax and pack
 * data, plus an optional OtherCodes list of type/value pairs. Element names come from the
 * XmlElement attribute strings, not from property names. Properties can be renamed without
 * changing the XML, but changing a string breaks the mapping.
 */
using System.Xml.Serialization;
using System.Collections.Generic;

namespace EldaZo.Application.Models
{
    [XmlRoot(ElementName = "ProductCatalogue-Header")]
    public class ProductCatalogueHeader
    {

        [XmlElement(ElementName = "ProductCatalogueNumber")]
        public string ProductCatalogueNumber { get; set; }

        /// <summary>
        /// This is typed as object, so XmlSerializer does not parse it as a date. Without an
        /// xsi:type attribute the content arrives as an array of XmlNode rather than a DateTime or
        /// a string.
        /// </summary>
        [XmlElement(ElementName = "ProductCatalogueDate")]
        public object ProductCatalogueDate { get; set; }
    }

    [XmlRoot(ElementName = "PackDetails")]
    public class PackDetails
    {

        /// <summary>
        /// Parsed with invariant culture, so 12.5 reads but 12,5 fails. An absent PackDetails
        /// element leaves the whole object null rather than giving a zero size.
        /// </summary>
        [XmlElement(ElementName = "UnitPacksize")]
        public double UnitPacksize { get; set; }
    }

    [XmlRoot(ElementName = "OtherCode")]
    public class OtherCode
    {

        [XmlElement(ElementName = "CodeType")]
        public string CodeType { get; set; }

        [XmlElement(ElementName = "CodeValue")]
        public string CodeValue { get; set; }
    }

    [XmlRoot(ElementName = "OtherCodes")]
    public class OtherCodes
    {

        /// <summary>
        /// Because XmlElement is on the list, repeated OtherCode elements sit directly under
        /// OtherCodes with no extra wrapper element around them.
        /// </summary>
        [XmlElement(ElementName = "OtherCode")]
        public List<OtherCode> OtherCodesList { get; set; }
    }

    [XmlRoot(ElementName = "Line-Item")]
    public class CatalogLineItem
    {

        [XmlElement(ElementName = "ProductCatalogueNumber")]
        public string ProductCatalogueNumber { get; set; }

        [XmlElement(ElementName = "ProductCatalogueDate")]
        public object ProductCatalogueDate { get; set; }

        /// <summary>
        /// As an XML boolean only true, false, 1 or 0 parse. A missing element leaves false, so an
        /// absent flag and a not-deleted item look the same.
        /// </summary>
        [XmlElement(ElementName = "Deleted")]
        public bool Deleted { get; set; }

        [XmlElement(ElementName = "EAN")]
        public string EAN { get; set; }

        [XmlElement(ElementName = "SupplierItemCode")]
        public string SupplierItemCode { get; set; }

        [XmlElement(ElementName = "AdditionalSupplierItemCode")]
        public string AdditionalSupplierItemCode { get; set; }

        [XmlElement(ElementName = "ItemDescription")]
        public string ItemDescription { get; set; }

        [XmlElement(ElementName = "ItemType")]
        public string ItemType { get; set; }

        [XmlElement(ElementName = "CategoryCode")]
        public string CategoryCode { get; set; }

        [XmlElement(ElementName = "CategoryName")]
        public string CategoryName { get; set; }

        [XmlElement(ElementName = "UnitOfMeasure")]
        public string UnitOfMeasure { get; set; }

        [XmlElement(ElementName = "UnitOfMeasureDescr")]
        public string UnitOfMeasureDescr { get; set; }

        [XmlElement(ElementName = "TaxCategoryCode")]
        public string TaxCategoryCode { get; set; }

        [XmlElement(ElementName = "TaxType")]
        public string TaxType { get; set; }

        /// <summary>
        /// This double is parsed with invariant rules, so a rate written as 20 or as 20.0 both give
        /// 20. A missing element gives 0.
        /// </summary>
        [XmlElement(ElementName = "TaxRate")]
        public double TaxRate { get; set; }

        [XmlElement(ElementName = "PackDetails")]
        public PackDetails PackDetails { get; set; }

        [XmlElement(ElementName = "OtherCodes")]
        public OtherCodes OtherCodes { get; set; }
    }

    [XmlRoot(ElementName = "Line")]
    public class CatalogLine
    {

        /// <summary>
        /// Holds a single value, so each Line carries exactly one Line-Item and the item count
        /// equals the Line count.
        /// </summary>
        [XmlElement(ElementName = "Line-Item")]
        public CatalogLineItem LineItem { get; set; }
    }

    [XmlRoot(ElementName = "ProductCatalogue-Lines")]
    public class ProductCatalogueLines
    {

        /// <summary>
        /// Line elements repeat directly inside ProductCatalogue-Lines. Their number can be
        /// compared with TotalLines from the summary, since the serializer itself does not check
        /// one against the other.
        /// </summary>
        [XmlElement(ElementName = "Line")]
        public List<CatalogLine> Lines { get; set; }
    }

    [XmlRoot(ElementName = "ProductCatalogue-Summary")]
    public class ProductCatalogueSummary
    {

        [XmlElement(ElementName = "TotalLines")]
        public int TotalLines { get; set; }
    }

    [XmlRoot(ElementName = "Document-ProductCatalogue")]
    public class DocumentProductCatalogue
    {

        [XmlElement(ElementName = "ProductCatalogue-Header")]
        public ProductCatalogueHeader ProductCatalogueHeader { get; set; }

        [XmlElement(ElementName = "ProductCatalogue-Lines")]
        public ProductCatalogueLines ProductCatalogueLines { get; set; }

        [XmlElement(ElementName = "ProductCatalogue-Summary")]
        public ProductCatalogueSummary ProductCatalogueSummary { get; set; }
    }

}
