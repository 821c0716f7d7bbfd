namespace WarehouseProEDIConnector.Models.Data.General
{
    /// <summary>The document statuses an inbox is listed by.</summary>
    public enum EDocumentStatus
    {
        New,
        Accepted,
        Rejected,
        All
    }

    /// <summary>Legal entity, sole trader, former sole trader, as the operator names them.</summary>
    public enum ERegistrationType
    {
        LE,
        SP,
        ExSP
    }

    /// <summary>A company: the own one (Common.MyCompany) or a partner found at the operator.</summary>
    public class SCompany
    {
        public string CompanyName { get; set; }
        public string INN { get; set; }
        public string KPP { get; set; }
        public string OGRN { get; set; }
        public string TaxBranch { get; set; }
        public string Email { get; set; }
        public string Phone { get; set; }
        public long EDIID { get; set; }
        public string EDIGID { get; set; }
        public ERegistrationType RegistrationType { get; set; }
        public SPerson FullName { get; set; } = new SPerson();
        public SAddress Address { get; set; } = new SAddress();
    }

    public class SPerson
    {
        public string First { get; set; }
        public string Middle { get; set; }
        public string Last { get; set; }
    }

    /// <summary>FullAddress is "643|ZIP|region|district|settlement|street|house|building|apartment" or text.</summary>
    public class SAddress
    {
        public string FullAddress { get; set; }
        public string City { get; set; }
        public int? State { get; set; }
        public string ZIP { get; set; }
        public string District { get; set; }
        public string Settlement { get; set; }
        public string Street { get; set; }
        public string House { get; set; }
        public string Building { get; set; }
        public string Apartment { get; set; }
    }

    /// <summary>The user who signs: from the certificate and the registration form.</summary>
    public class SUser
    {
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string MiddleName { get; set; }
        public string INN { get; set; }
        public string Position { get; set; }
        public string SNILS { get; set; }
        public string EMail { get; set; }
        public string Phone { get; set; }
        public long EDIID { get; set; }
    }
}
