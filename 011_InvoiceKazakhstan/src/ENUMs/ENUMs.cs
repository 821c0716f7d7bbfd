/*
 * Declares the enum types used in JSON for sessions, invoices and the parties on them. Each is
 * marked with Json.NET's StringEnumConverter, so values are written and read as member names such
 * as "OUTBOUND" rather than as numbers. Because the name is the wire value, renaming a member
 * changes what is sent and what earlier JSON can be read back into. Reordering members changes
 * only their integer values.
 */
namespace InvoiceKazakhstan.ENUMs
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Converters;
    
    /// <summary>
    /// Unlike the other enums here this one is internal, so it cannot appear on public members seen
    /// by other assemblies. NO_CONNECTION is member 0, so it is also the value of an unset field.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    internal enum SessionStatusType
    {

        NO_CONNECTION,

        OK,

        NOT_FOUND,

        CLOSED,
    }
    /// <summary>
    /// Numbering starts at 1, so an unset InvoiceType field holds 0, which matches no named member.
    /// The explicit numbers matter for integer casts, not for the JSON text.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum InvoiceType
    {

        ORDINARY_INVOICE = 1,

        FIXED_INVOICE = 2,

        ADDITIONAL_INVOICE = 3,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum CustomerType
    {

        COMMITTENT,

        BROKER,

        LESSEE,

        JOINT_ACTIVITY_PARTICIPANT,

        PUBLIC_OFFICE,

        NONRESIDENT,

        SHARING_AGREEMENT_PARTICIPANT,

        PRINCIPAL,

        RETAIL,

        INDIVIDUAL,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum Direction
    {

        OUTBOUND,

        INBOUND,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum NdsRateType
    {

        WITH_NDS,

        WITHOUT_NDS_NOT_KZ,
    }
    /// <summary>
    /// Has the same three names as SntPaperReasonTypeV1, so JSON text written from one can be read
    /// into the other.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum PaperReasonType
    {

        DOWN_TIME,

        UNLAWFUL_REMOVAL_REGISTRATION,

        MISSING_REQUIREMENT,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SellerType
    {

        COMMITTENT,

        BROKER,

        FORWARDER,

        LESSOR,

        JOINT_ACTIVITY_PARTICIPANT,

        SHARING_AGREEMENT_PARTICIPANT,

        EXPORTER,

        TRANSPORTER,

        PRINCIPAL,
    }
    /// <summary>
    /// Holds the same fifteen names with the same numbers as SntSellerTypeV1, so an integer cast
    /// between the two keeps the name; for example, 12 is COMITENT in both.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntCustomerTypeV1
    {

        LAWYER = 1,

        NOTARY = 2,

        MEDIATOR = 3,

        BAILIFF = 4,

        INDIVIDUAL = 5,

        RETAIL = 6,

        RETAILER = 7,

        PHARMACEUTIC_PRODUCER = 8,

        LESSEE = 9,

        LESSOR = 10,

        PRINCIPAL = 11,

        COMITENT = 12,

        BROKER = 13,

        SHARING_AGREEMENT_PARTICIPANT = 14,

        JOINT_ACTIVITY_PARTICIPANT = 15,
    }
    /// <summary>
    /// Lines up with SntImportTypeV1 for values 1 to 5, with EXPORT_FROM_SEZ and IMPORT_IN_SEZ both
    /// at 5. AIRCRAFT_REFUELING at 6 has no import counterpart.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntExportTypeV1
    {

        EXPORT = 1,

        EXPORT_FOR_PROCESSING = 2,

        TEMPORARY_EXPORT = 3,

        EXPORT_OF_TEMPORARY_IMPORTED_PRODUCT = 4,

        EXPORT_FROM_SEZ = 5,

        AIRCRAFT_REFUELING = 6,
    }

    [JsonConverter(typeof(StringEnumConverter))]
    public enum euFormReorganizationType
    {

        MERGER,

        DIVISION,

        SPIN_OFF,

        TAKEOVER,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum euFormDetailingType
    {

        CONVERSION,

        PACKING,

        UNPACKING,

        RE_SORTING,

        EDITING,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum eCustomsDutyType
    {

        CCT,

        WTO,

        EAEU,

        NOT_INSTALLED,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntImportTypeV1
    {

        IMPORT = 1,

        IMPORT_FOR_PROCESSING = 2,

        TEMPORARY_IMPORT = 3,

        IMPORT_OF_TEMPORARY_EXPORTED_PRODUCT = 4,

        IMPORT_IN_SEZ = 5,
    }
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntPaperReasonTypeV1
    {

        DOWN_TIME,

        UNLAWFUL_REMOVAL_REGISTRATION,

        MISSING_REQUIREMENT,
    }
    /// <summary>
    /// Members are numbered from 0 by position, so GENERAL is the value of an unset field.
    /// Inserting a member anywhere but the end shifts the integers of the members after it.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntProductCategory
    {

        GENERAL,

        ETHANOL,

        WINEMATERIAL,

        ALCOHOLBEER,

        ALCOHOLEXCEPTBEER,

        OIL,

        BIOFUEL,

        TOBACCO,

        PRODUCTWITHDIGITALMARK,

        EXPORTCONTROL,
    }

    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntSellerTypeV1
    {

        LAWYER = 1,

        NOTARY = 2,

        MEDIATOR = 3,

        BAILIFF = 4,

        INDIVIDUAL = 5,

        RETAIL = 6,

        RETAILER = 7,

        PHARMACEUTIC_PRODUCER = 8,

        LESSEE = 9,

        LESSOR = 10,

        PRINCIPAL = 11,

        COMITENT = 12,

        BROKER = 13,

        SHARING_AGREEMENT_PARTICIPANT = 14,

        JOINT_ACTIVITY_PARTICIPANT = 15,
    }

    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntTransferTypeV1
    {

        ONE_PERSON_IN_KZ = 1,

        ONE_PERSON_IN_EAEU = 2,

        OTHER = 3,
    }

    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntTransportTypeV1
    {

        AUTOMOBILE = 1,

        RAILWAY = 2,

        AIR = 3,

        MARINE = 4,

        PIPELINE = 5,

        MULTIMODAL = 6,
    }
    /// <summary>
    /// As with InvoiceType, 0 is not a named member, so a default SntType value has no name.
    /// </summary>
    [JsonConverter(typeof(StringEnumConverter))]
    public enum SntType
    {

        PRIMARY_SNT = 1,

        RETURNED_SNT = 2,

        FIXED_SNT = 3,
    }
}
