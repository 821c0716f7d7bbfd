/*
 * Maps the seller's title of a UPD or TORG-12 exchange file onto classes that XmlSerializer fills
 * from the Файл root down. Both forms share types where their parts match: SellerInformation sits
 * under СвСчФакт in a UPD and under СвТНО/ТН/Участники in a TORG-12, and goods lines become
 * InvoiceItem from either ТаблСчФакт or ТаблТН. An element the file lacks leaves its property
 * null, and a missing numeric attribute leaves 0, so readers follow the branch that KND selects.
 * Attributes and elements not mapped here are skipped.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace WarehouseProEDIConnector.Models.Data.XMLSerializer
{
    /// <summary>
    /// The FNS exchange file (Файл) of a seller's UPD (КНД 1115131) or TORG-12 (КНД 1175010): the
    /// parts the connector reads.
    /// </summary>
    [XmlRoot("Файл")]
    public class RootClass
    {
        /// <summary>
        /// The root element must be named Файл and have no XML namespace, or Deserialize throws.
        /// </summary>
        [XmlAttribute("ИдФайл")] public string FileID { get; set; }
        [XmlElement("СвУчДокОбор")] public InformationAboutEDISender InformationAboutEDISenderCollection { get; set; }
        [XmlElement("Документ")] public Document Document { get; set; }
        /// <summary>The buyer's title (ИнфПок): a file that is not a seller's document.</summary>
        [XmlElement("ИнфПок")] public object BuyerInformation { get; set; }
    }

    public class InformationAboutEDISender
    {
        [XmlAttribute("ИдОтпр")] public string SenderID { get; set; }
        [XmlAttribute("ИдПол")] public string RecipientID { get; set; }
    }

    public enum EDocumentType
    {
        [XmlEnum("1115131")] Invoice,
        [XmlEnum("1175010")] PackingList
    }

    public class Document
    {
        /// <summary>
        /// A КНД other than the two XmlEnum values makes Deserialize throw; a missing attribute
        /// leaves the first member, Invoice.
        /// </summary>
        [XmlAttribute("КНД")] public EDocumentType KND { get; set; }
        [XmlElement("СвСчФакт")] public DocumentInformation DocumentInformation { get; set; }
        /// <summary>
        /// Null when the file has no ТаблСчФакт, as when its lines sit under СвТНО instead.
        /// </summary>
        [XmlElement("ТаблСчФакт")] public InvoiceTable InvoiceTable { get; set; }
        [XmlElement("СвТНО")] public PackingList PackingList { get; set; }
    }

    public class DocumentInformation
    {
        [XmlAttribute("НомерСчФ")] public string InvoiceNumber { get; set; }
        /// <summary>
        /// Kept as text: no date is parsed here, so an odd date format does not stop
        /// deserialization.
        /// </summary>
        [XmlAttribute("ДатаСчФ")] public string InvoiceDate { get; set; }
        [XmlElement("СвПрод")] public SellerInformation SellerInformation { get; set; }
    }

    public class SellerInformation
    {
        [XmlElement("ИдСв")] public IdentificationInformation IdentificationInformation { get; set; }
        [XmlElement("Адрес")] public Address Address { get; set; }
    }

    public class IdentificationInformation
    {
        /// <summary>
        /// Whichever of СвЮЛУч and СвИП is absent stays null, so callers test both.
        /// </summary>
        [XmlElement("СвЮЛУч")] public Company Company { get; set; }
        [XmlElement("СвИП")] public Individual Individual { get; set; }
    }

    public class Company
    {
        [XmlAttribute("НаимОрг")] public string Name { get; set; }
        /// <summary>
        /// INN and KPP stay strings so that leading zeros survive; as a number, 0123456789 would
        /// lose its first digit.
        /// </summary>
        [XmlAttribute("ИННЮЛ")] public string INN { get; set; }
        [XmlAttribute("КПП")] public string KPP { get; set; }
    }

    public class Individual
    {
        [XmlAttribute("ИННФЛ")] public string INN { get; set; }
        [XmlElement("ФИО")] public FullName FullName { get; set; }
    }

    public class FullName
    {
        [XmlAttribute("Фамилия")] public string LastName { get; set; }
        [XmlAttribute("Имя")] public string FirstName { get; set; }
        [XmlAttribute("Отчество")] public string MiddleName { get; set; }
    }

    public class Address
    {
        [XmlElement("АдрРФ")] public AddressRussia AddressRussia { get; set; }
        [XmlElement("АдрИнф")] public AddressText AddressText { get; set; }
    }

    public class AddressRussia
    {
        [XmlAttribute("Индекс")] public string ZIPCode { get; set; }
        [XmlAttribute("КодРегион")] public string RegionCode { get; set; }
        [XmlAttribute("Район")] public string District { get; set; }
        [XmlAttribute("Город")] public string City { get; set; }
        [XmlAttribute("НаселПункт")] public string Settlement { get; set; }
        [XmlAttribute("Улица")] public string Street { get; set; }
        [XmlAttribute("Дом")] public string House { get; set; }
        [XmlAttribute("Корпус")] public string Building { get; set; }
        [XmlAttribute("Кварт")] public string Apartment { get; set; }
    }

    public class AddressText
    {
        [XmlAttribute("КодСтр")] public string CountryCode { get; set; }
        [XmlAttribute("АдрТекст")] public string Address { get; set; }
    }

    public class InvoiceTable
    {
        /// <summary>
        /// With XmlElement on a list, the СведТов elements sit directly in ТаблСчФакт with no
        /// wrapper, and each becomes an item in file order.
        /// </summary>
        [XmlElement("СведТов")] public List<InvoiceItem> Items { get; set; }
        [XmlElement("ВсегоОпл")] public PaymentInformation PaymentInformation { get; set; }
    }

    /// <summary>A goods line: its code (КодТов), name, quantity, price and VAT rate ("20%").</summary>
    public class InvoiceItem
    {
        [XmlAttribute("НомСтр")] public int LineNumber { get; set; }
        [XmlAttribute("НаимТов")] public string Name { get; set; }
        /// <summary>
        /// XmlSerializer reads doubles without regard to culture: 12.5 parses, while 12,5 makes
        /// Deserialize throw.
        /// </summary>
        [XmlAttribute("КолТов")] public double Quantity { get; set; }
        [XmlAttribute("ЦенаТов")] public double Price { get; set; }
        /// <summary>
        /// Text rather than a number, because the rate carries a percent sign that a double
        /// property could not read.
        /// </summary>
        [XmlAttribute("НалСт")] public string TaxRate { get; set; }
        [XmlAttribute("СтТовУчНал")] public double SumWithVAT { get; set; }
        [XmlElement("ДопСведТов")] public ItemDetails Details { get; set; }
    }

    public class ItemDetails
    {
        [XmlAttribute("КодТов")] public string Code { get; set; }
    }

    public class PaymentInformation
    {
        [XmlAttribute("СтТовУчНалВсего")] public double TotalWithVAT { get; set; }
        [XmlElement("СумНалВсего")] public TotalSumVAT TotalSumVAT { get; set; }
    }

    public class TotalSumVAT
    {
        /// <summary>
        /// Read from the element's text, not from an attribute; if СумНал is absent, the value
        /// stays 0.
        /// </summary>
        [XmlElement("СумНал")] public double Value { get; set; }
    }

    public class PackingList
    {
        [XmlElement("ТН")] public PackingListHeader Header { get; set; }
        [XmlElement("ТаблТН")] public PackingListDetails Details { get; set; }
    }

    public class PackingListHeader
    {
        [XmlElement("РеквТН")] public DateAndNumber DateAndNumber { get; set; }
        [XmlElement("Участники")] public Participants Participants { get; set; }
    }

    public class DateAndNumber
    {
        [XmlAttribute("НомТН")] public string InvoiceNumber { get; set; }
        [XmlAttribute("ДатаТН")] public string InvoiceDate { get; set; }
    }

    public class Participants
    {
        [XmlElement("СвПрод")] public SellerInformation SellerInformation { get; set; }
    }

    public class PackingListDetails
    {
        /// <summary>
        /// TORG-12 lines reuse the InvoiceItem mapping: their attributes with these names fill it,
        /// and the rest are skipped.
        /// </summary>
        [XmlElement("СвТов")] public List<InvoiceItem> Items { get; set; }
        [XmlElement("Всего")] public PackingListTotal Total { get; set; }
    }

    public class PackingListTotal
    {
        [XmlAttribute("СтУчНДС")] public double TotalWithVAT { get; set; }
        [XmlAttribute("СумНДС")] public double TotalSumVAT { get; set; }
    }
}
