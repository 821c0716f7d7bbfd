/*
 * Holds one Partners record as a bindable object of 34 column-backed values plus a PartnerGroup
 * reference, where each setter stores its value and raises PropertyChanged with the property's
 * name. The DataRow constructor maps database columns to properties and trims every string. The
 * value constructor takes the same 34 values in field order and does no trimming. PartnerGroup is
 * set by neither constructor: it stays null until LoadPartnerGroupRow queries PartnersGroups by id
 * and wraps the first row in a PartnerGroupRow.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class PartnerRow : System.ComponentModel.INotifyPropertyChanged
    {
        private int id;
        private string code;
        /// <summary>
        /// Company, Mol, City, Address and Phone each have a second field ending in 2, read from a
        /// column of the same name with 2 appended.
        /// </summary>
        private string company;
        private string company2;
        /// <summary>
        /// Mol and Mol2 are read from the upper-case columns MOL and MOL2.
        /// </summary>
        private string mol;
        private string mol2;
        private string city;
        private string city2;
        private string address;
        private string address2;
        private string phone;
        private string phone2;
        private string fax;
        /// <summary>
        /// Filled from the column eMail, whose spelling differs from the property name; a rename on
        /// either side must keep the DataRow constructor in step.
        /// </summary>
        private string email;
        private string taxNo;
        /// <summary>
        /// TaxNo and Bulstat are separate trimmed strings read from columns of the same names.
        /// </summary>
        private string bulstat;
        private string bankName;
        private string bankCode;
        private string bankAcct;
        /// <summary>
        /// The three BankVat fields sit alongside BankName, BankCode and BankAcct and map to
        /// columns spelled BankVATName, BankVATCode and BankVATAcct.
        /// </summary>
        private string bankVatName;
        private string bankVatCode;
        private string bankVatAcct;
        private int priceGroup;
        /// <summary>
        /// Read with Field&lt;double&gt;, which unboxes exactly, so the Discount column must yield
        /// a double; a decimal or single-precision value throws InvalidCastException.
        /// </summary>
        private double discount;
        /// <summary>
        /// Int16 here and in isVeryUsed matches what the Type and IsVeryUsed columns are read as;
        /// changing these to int would make a Field&lt;int&gt; read of an Int16 value throw, since
        /// unboxing needs the exact type.
        /// </summary>
        private Int16 partnerType;
        private Int16 isVeryUsed;
        /// <summary>
        /// UserId and GroupId come from columns UserID and GroupID; GroupId is stored but not used
        /// to load PartnerGroup.
        /// </summary>
        private int userId;
        private int groupId;
        /// <summary>
        /// A plain DateTime, not nullable, so a DBNull UserRealTime column makes the DataRow
        /// constructor throw.
        /// </summary>
        private DateTime userRealTime;
        private int deleted;
        /// <summary>
        /// CardNumber, Note1 and Note2 are trimmed strings from columns of the same names, and
        /// PaymentDays after them must be a non-null Int32.
        /// </summary>
        private string cardNumber;
        private string note1;
        private string note2;
        private int paymentDays;
        /// <summary>
        /// Null after construction; filled only by LoadPartnerGroupRow or the setter, never derived
        /// from GroupId.
        /// </summary>
        private PartnerGroupRow partnerGroup;
        /// <summary>
        /// Every property below follows one pattern: the setter writes the field and then calls
        /// OnPropertyChanged with the property name as a literal, so a renamed property needs its
        /// literal renamed too or listeners will watch the old name.
        /// </summary>
        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }

        public string Code
        {
            get { return code; }
            set { code = value; OnPropertyChanged("Code"); }
        }

        public string Company
        {
            get { return company; }
            set { company = value; OnPropertyChanged("Company"); }
        }

        public string Company2
        {
            get { return company2; }
            set { company2 = value; OnPropertyChanged("Company2"); }
        }

        public string Mol
        {
            get { return mol; }
            set { mol = value; OnPropertyChanged("Mol"); }
        }

        public string Mol2
        {
            get { return mol2; }
            set { mol2 = value; OnPropertyChanged("Mol2"); }
        }

        public string City
        {
            get { return city; }
            set { city = value; OnPropertyChanged("City"); }
        }

        public string City2
        {
            get { return city2; }
            set { city2 = value; OnPropertyChanged("City2"); }
        }

        public string Address
        {
            get { return address; }
            set { address = value; OnPropertyChanged("Address"); }
        }

        public string Address2
        {
            get { return address2; }
            set { address2 = value; OnPropertyChanged("Address2"); }
        }

        public string Phone
        {
            get { return phone; }
            set { phone = value; OnPropertyChanged("Phone"); }
        }

        public string Phone2
        {
            get { return phone2; }
            set { phone2 = value; OnPropertyChanged("Phone2"); }
        }

        public string Fax
        {
            get { return fax; }
            set { fax = value; OnPropertyChanged("Fax"); }
        }

        public string Email
        {
            get { return email; }
            set { email = value; OnPropertyChanged("Email"); }
        }

        public string TaxNo
        {
            get { return taxNo; }
            set { taxNo = value; OnPropertyChanged("TaxNo"); }
        }

        public string Bulstat
        {
            get { return bulstat; }
            set { bulstat = value; OnPropertyChanged("Bulstat"); }
        }

        public string BankName
        {
            get { return bankName; }
            set { bankName = value; OnPropertyChanged("BankName"); }
        }

        public string BankCode
        {
            get { return bankCode; }
            set { bankCode = value; OnPropertyChanged("BankCode"); }
        }

        public string BankAcct
        {
            get { return bankAcct; }
            set { bankAcct = value; OnPropertyChanged("BankAcct"); }
        }

        public string BankVatName
        {
            get { return bankVatName; }
            set { bankVatName = value; OnPropertyChanged("BankVatName"); }
        }

        public string BankVatCode
        {
            get { return bankVatCode; }
            set { bankVatCode = value; OnPropertyChanged("BankVatCode"); }
        }

        public string BankVatAcct
        {
            get { return bankVatAcct; }
            set { bankVatAcct = value; OnPropertyChanged("BankVatAcct"); }
        }

        public int PriceGroup
        {
            get { return priceGroup; }
            set { priceGroup = value; OnPropertyChanged("PriceGroup"); }
        }

        public double Discount
        {
            get { return discount; }
            set { discount = value; OnPropertyChanged("Discount"); }
        }

        /// <summary>
        /// Backed by the column named Type, not PartnerType.
        /// </summary>
        public Int16 PartnerType
        {
            get { return partnerType; }
            set { partnerType = value; OnPropertyChanged("PartnerType"); }
        }

        public Int16 IsVeryUsed
        {
            get { return isVeryUsed; }
            set { isVeryUsed = value; OnPropertyChanged("IsVeryUsed"); }
        }

        public int UserId
        {
            get { return userId; }
            set { userId = value; OnPropertyChanged("UserId"); }
        }

        public int GroupId
        {
            get { return groupId; }
            set { groupId = value; OnPropertyChanged("GroupId"); }
        }

        public DateTime UserRealTime
        {
            get { return userRealTime; }
            set { userRealTime = value; OnPropertyChanged("UserRealTime"); }
        }

        public int Deleted
        {
            get { return deleted; }
            set { deleted = value; OnPropertyChanged("Deleted"); }
        }

        public string CardNumber
        {
            get { return cardNumber; }
            set { cardNumber = value; OnPropertyChanged("CardNumber"); }
        }

        public string Note1
        {
            get { return note1; }
            set { note1 = value; OnPropertyChanged("Note1"); }
        }

        public string Note2
        {
            get { return note2; }
            set { note2 = value; OnPropertyChanged("Note2"); }
        }

        public int PaymentDays
        {
            get { return paymentDays; }
            set { paymentDays = value; OnPropertyChanged("PaymentDays"); }
        }

        public PartnerGroupRow PartnerGroup
        {
            get { return partnerGroup; }
            set { partnerGroup = value; OnPropertyChanged("PartnerGroup"); }
        }

        public PartnerRow()
        {
            
        }
        /// <summary>
        /// Each string column goes through ?.Trim(): " ABC " becomes "ABC" and DBNull stays null.
        /// Value columns (int, Int16, double, DateTime) have no such guard, so a DBNull in any of
        /// them throws InvalidCastException before the object is returned.
        /// </summary>
        public PartnerRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Code = _row.Field<string>("Code")?.Trim();
            Company = _row.Field<string>("Company")?.Trim();
            Company2 = _row.Field<string>("Company2")?.Trim();
            Mol = _row.Field<string>("MOL")?.Trim();
            Mol2 = _row.Field<string>("MOL2")?.Trim();
            City = _row.Field<string>("City")?.Trim();
            City2 = _row.Field<string>("City2")?.Trim();
            Address = _row.Field<string>("Address")?.Trim();
            Address2 = _row.Field<string>("Address2")?.Trim();
            Phone = _row.Field<string>("Phone")?.Trim();
            Phone2 = _row.Field<string>("Phone2")?.Trim();
            Fax = _row.Field<string>("Fax")?.Trim();
            Email = _row.Field<string>("eMail")?.Trim();
            TaxNo = _row.Field<string>("TaxNo")?.Trim();
            Bulstat = _row.Field<string>("Bulstat")?.Trim();
            BankName = _row.Field<string>("BankName")?.Trim();
            BankCode = _row.Field<string>("BankCode")?.Trim();
            BankAcct = _row.Field<string>("BankAcct")?.Trim();
            BankVatName = _row.Field<string>("BankVATName")?.Trim();
            BankVatCode = _row.Field<string>("BankVATCode")?.Trim();
            BankVatAcct = _row.Field<string>("BankVATAcct")?.Trim();
            PriceGroup = _row.Field<int>("PriceGroup");
            Discount = _row.Field<double>("Discount");
            // The Type column feeds PartnerType; Field<Int16> throws if the column holds Int32
            // values.
            PartnerType = _row.Field<Int16>("Type");
            IsVeryUsed = _row.Field<Int16>("IsVeryUsed");
            UserId = _row.Field<int>("UserID");
            GroupId = _row.Field<int>("GroupID");
            UserRealTime = _row.Field<DateTime>("UserRealTime");
            Deleted = _row.Field<int>("Deleted");
            CardNumber = _row.Field<string>("CardNumber")?.Trim();
            Note1 = _row.Field<string>("Note1")?.Trim();
            Note2 = _row.Field<string>("Note2")?.Trim();
            PaymentDays = _row.Field<int>("PaymentDays");
        }
        /// <summary>
        /// Takes the 34 values in the same order as the fields and stores them as given, without
        /// the trimming the DataRow constructor applies, so padded strings passed here stay padded.
        /// </summary>
        public PartnerRow(int id, string code, string company, string company2, string mol, string mol2, string city, string city2, string address, string address2, string phone, string phone2, string fax, string email, string taxNo, string bulstat, string bankName, string bankCode, string bankAcct, string bankVatName, string bankVatCode, string bankVatAcct, int priceGroup, double discount, Int16 partnerType, Int16 isVeryUsed, int userId, int groupId, DateTime userRealTime, int deleted, string cardNumber, string note1, string note2, int paymentDays)
        {
            Id = id;
            Code = code;
            Company = company;
            Company2 = company2;
            Mol = mol;
            Mol2 = mol2;
            City = city;
            City2 = city2;
            Address = address;
            Address2 = address2;
            Phone = phone;
            Phone2 = phone2;
            Fax = fax;
            Email = email;
            TaxNo = taxNo;
            Bulstat = bulstat;
            BankName = bankName;
            BankCode = bankCode;
            BankAcct = bankAcct;
            BankVatName = bankVatName;
            BankVatCode = bankVatCode;
            BankVatAcct = bankVatAcct;
            PriceGroup = priceGroup;
            Discount = discount;
            PartnerType = partnerType;
            IsVeryUsed = isVeryUsed;
            UserId = userId;
            GroupId = groupId;
            UserRealTime = userRealTime;
            Deleted = deleted;
            CardNumber = cardNumber;
            Note1 = note1;
            Note2 = note2;
            PaymentDays = paymentDays;
        }

        /// <summary>
        /// Queries PartnersGroups for the id given, which need not equal GroupId, and wraps Rows[0]
        /// of the first table. An empty result throws IndexOutOfRangeException before the setter
        /// runs, leaving the previous PartnerGroup in place; a duplicate id still yields only the
        /// first row.
        /// </summary>
        public void LoadPartnerGroupRow(int _groupId)
        {
            PartnerGroup = new PartnerGroupRow(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From PartnersGroups Where ID = ?", new object[] { _groupId }).Tables[0].Rows[0]);
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Passing no name sends an empty property name, which binding listeners treat as every
        /// property changed.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
