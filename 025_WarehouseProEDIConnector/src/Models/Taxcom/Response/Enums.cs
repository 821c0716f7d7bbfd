/*
 * Maps document type names, reglament codes and transaction codes from Taxcom XML responses onto
 * enums. XmlEnum fixes the exact text that XmlSerializer matches, so a member can be renamed
 * without changing what is parsed. An XML value that is not listed makes deserialization fail. The
 * Description attributes give human-readable labels for the document types.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using WarehouseProEDIConnector.Models.Data.General;

namespace WarehouseProEDIConnector.Models.Taxcom.Response
{
    public enum EDocumentTypeName
    {
        /// <summary>
        /// The wire name differs from the member name, so changing this XmlEnum string changes
        /// which XML value maps to Invoice.
        /// </summary>
        [XmlEnum("ExpInvoiceAndPrimaryAccountingDocumentVendor")]
        [Description("Счет-фактура и документ об отгрузке товаров")]
        Invoice,

        [XmlEnum("SendingTimeConfirmation")]
        [Description("Подтверждение (служебное сообщение)")]
        Confirmation
    }


    /// <summary>
    /// Each XmlEnum string here equals its member name; the attribute still keeps the wire text
    /// fixed if a member is renamed.
    /// </summary>
    public enum EReglamentCode
    {
        [XmlEnum("Invoice")]
        Invoice,

        [XmlEnum("Formalized")]
        Formalized,

        [XmlEnum("Nonformalized")]
        Nonformalized,

        [XmlEnum("Pricat")]
        Pricat,

        [XmlEnum("Orders")]
        Orders,

        [XmlEnum("Advert")]
        Advert
    }


    /// <summary>
    /// Member order carries no meaning for XML, since matching uses the XmlEnum text rather than
    /// the numeric value.
    /// </summary>
    public enum ETransactionCode
    {
        [XmlEnum("Invoice")]
        Invoice,

        [XmlEnum("SendConfirmation")]
        SendConfirmation,

        [XmlEnum("SendConfirmationReceiveNotice")]
        SendConfirmationReceiveNotice,

        [XmlEnum("ReceiveNotice")]
        ReceiveNotice,

        [XmlEnum("ReceiveNoticePostDateConfirmation")]
        ReceiveNoticePostDateConfirmation,

        [XmlEnum("CustomerInformation")]
        CustomerInformation,

        [XmlEnum("CustomerInformationPostDateConfirmation")]
        CustomerInformationPostDateConfirmation,

        [XmlEnum("CustomerInformationPostDateConfirmationReceiveNotice")]
        CustomerInformationPostDateConfirmationReceiveNotice,

        [XmlEnum("CorrectionNotice")]
        CorrectionNotice,

        [XmlEnum("CorrectionNoticeReceiveNotice")]
        CorrectionNoticeReceiveNotice,

        [XmlEnum("CancellationOffer")]
        CancellationOffer,

        [XmlEnum("CancellationOfferResign")]
        CancellationOfferResign,

        [XmlEnum("CancellationOfferReject")]
        CancellationOfferReject
    }
}
