/*
 * Holds one payment operation row as a bindable object whose setters raise PropertyChanged, filled
 * from a DataRow or from 14 values. Display names and related records are not part of
 * construction. Five Load methods each run a parameterized query by id and set OperTypeName,
 * PaymentTypeName, PartnerRow, UserRow or ObjectRow, so each of these stays null until its method
 * is called. Every Load call runs its own query, so loading all five for a list of payments costs
 * five queries per row.
 */
using System;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class PaymentRow : System.ComponentModel.INotifyPropertyChanged
    {
        private int id;
        private int operType;
        private int acct;
        private int partnerId;
        private double qtty;
        private int mode;
        private int sign;
        private DateTime date;
        private int userId;
        private int objectId;
        private DateTime userRealTime;
        private int paymentType;
        /// <summary>
        /// Public, so code that writes this field directly bypasses the TransactionNumber setter
        /// and raises no PropertyChanged.
        /// </summary>
        public string transactionNumber;
        private DateTime endDate;
        /// <summary>
        /// OperTypeName and PaymentTypeName are not read by the DataRow constructor; only
        /// LoadOperTypeName and LoadPaymentTypeName set them.
        /// </summary>
        private string operTypeName;
        private string paymentTypeName;
        /// <summary>
        /// The three related rows start null and are replaced whole by their Load methods, each of
        /// which builds a new object rather than updating the old one.
        /// </summary>
        private PartnerRow partnerRow;
        private ObjectRow objectRow;
        private UserRow userRow;

        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }

        public int OperType
        {
            get { return operType; }
            set { operType = value; OnPropertyChanged("OperType"); }
        }

        public int Acct
        {
            get { return acct; }
            set { acct = value; OnPropertyChanged("Acct"); }
        }

        public int PartnerId
        {
            get { return partnerId; }
            set { partnerId = value; OnPropertyChanged("PartnerId"); }
        }

        public double Qtty
        {
            get { return qtty; }
            set { qtty = value; OnPropertyChanged("Qtty"); }
        }

        public int Mode
        {
            get { return mode; }
            set { mode = value; OnPropertyChanged("Mode"); }
        }

        public int Sign
        {
            get { return sign; }
            set { sign = value; OnPropertyChanged("Sign"); }
        }

        public DateTime Date
        {
            get { return date; }
            set { date = value; OnPropertyChanged("Date"); }
        }

        public int UserId
        {
            get { return userId; }
            set { userId = value; OnPropertyChanged("UserId"); }
        }

        public int ObjectId
        {
            get { return objectId; }
            set { objectId = value; OnPropertyChanged("ObjectId"); }
        }

        public DateTime UserRealTime
        {
            get { return userRealTime; }
            set { userRealTime = value; OnPropertyChanged("UserRealTime"); }
        }

        public int PaymentType
        {
            get { return paymentType; }
            set { paymentType = value; OnPropertyChanged("PaymentType"); }
        }

        public string TransactionNumber
        {
            get { return transactionNumber; }
            set { transactionNumber = value; OnPropertyChanged("TransactionNumber"); }
        }

        public DateTime EndDate
        {
            get { return endDate; }
            set { endDate = value; OnPropertyChanged("EndDate"); }
        }

        public string OperTypeName
        {
            get { return operTypeName; }
            set { operTypeName = value; OnPropertyChanged("OperTypeName"); }
        }

        public string PaymentTypeName
        {
            get { return paymentTypeName; }
            set { paymentTypeName = value; OnPropertyChanged("PaymentTypeName"); }
        }

        public PartnerRow PartnerRow
        {
            get { return partnerRow; }
            set { partnerRow = value; OnPropertyChanged("PartnerRow"); }
        }

        public ObjectRow ObjectRow
        {
            get { return objectRow; }
            set { objectRow = value; OnPropertyChanged("ObjectRow"); }
        }

        public UserRow UserRow
        {
            get { return userRow; }
            set { userRow = value; OnPropertyChanged("UserRow"); }
        }

        public PaymentRow()
        {

        }
        /// <summary>
        /// Column Type feeds PaymentType. Every value read uses Field&lt;T&gt;, so DBNull in any
        /// int, double or DateTime column throws InvalidCastException, and the values must be
        /// exactly Int32, Double and DateTime.
        /// </summary>
        public PaymentRow(DataRow _operRow)
        {
            Id = _operRow.Field<int>("ID");
            OperType = _operRow.Field<int>("OperType");
            Acct = _operRow.Field<int>("Acct");
            PartnerId = _operRow.Field<int>("PartnerID");
            Qtty = _operRow.Field<double>("Qtty");
            Mode = _operRow.Field<int>("Mode");
            Sign = _operRow.Field<int>("Sign");
            Date = _operRow.Field<DateTime>("Date");
            UserId = _operRow.Field<int>("UserID");
            ObjectId = _operRow.Field<int>("ObjectID");
            UserRealTime = _operRow.Field<DateTime>("UserRealTime");
            PaymentType = _operRow.Field<int>("Type");
            // Trim is called without ?., so a DBNull TransactionNumber makes this line throw
            // NullReferenceException, unlike the trimmed strings in the other row classes.
            TransactionNumber = _operRow.Field<string>("TransactionNumber").Trim();
            EndDate = _operRow.Field<DateTime>("EndDate");
        }

        /// <summary>
        /// Stores the 14 values as given, with no trimming of transactionNumber, in the same order
        /// as the DataRow constructor reads them.
        /// </summary>
        public PaymentRow(int id, int operType, int acct, int partnerId, double qtty, int mode, int sign, DateTime date, int userId, int objectId, DateTime userRealTime, int paymentType, string transactionNumber, DateTime endDate)
        {
            Id = id;
            OperType = operType;
            Acct = acct;
            PartnerId = partnerId;
            Qtty = qtty;
            Mode = mode;
            Sign = sign;
            Date = date;
            UserId = userId;
            ObjectId = objectId;
            UserRealTime = userRealTime;
            PaymentType = paymentType;
            TransactionNumber = transactionNumber;
            EndDate = endDate;
        }

        /// <summary>
        /// lang names the selected column, and id fills the ? placeholder. The
        /// scalar result must be non-null, because ToString is called on it directly.
        /// </summary>
        public void LoadOperTypeName(int id, string lang = "RU")
        {
            OperTypeName = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select " + lang + " From OperationType Where ID = ?", new object[] { id }).ToString().Trim();
        }
        /// <summary>
        /// Reads the Name column of PaymentTypes for the id and stores it trimmed; if the call
        /// yields no object, ToString throws and PaymentTypeName keeps its old value.
        /// </summary>
        public void LoadPaymentTypeName(int id)
        {
            PaymentTypeName = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select Name From PaymentTypes Where ID = ?", new object[] { id }).ToString().Trim();
        }

        /// <summary>
        /// Takes the partner id as an argument instead of reading PartnerId, so the caller chooses
        /// which partner loads. The first Partners row goes through the trimming PartnerRow
        /// constructor, and no match throws IndexOutOfRangeException at Rows[0].
        /// </summary>
        public void LoadPartnerRow(int partnerId)
        {
            PartnerRow = new PartnerRow(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Partners Where ID = ?", new object[] { partnerId }).Tables[0].Rows[0]);
        }
        /// <summary>
        /// Builds a UserRow from the first Users row for the id; with no matching row Rows[0]
        /// throws and UserRow is left unchanged.
        /// </summary>
        public void LoadUserRow(int userId)
        {
            UserRow = new UserRow(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Users Where ID = ?", new object[] { userId }).Tables[0].Rows[0]);
        }
        /// <summary>
        /// Same shape as LoadPartnerRow, but for Objects. The new ObjectRow's own ObjectGroup is
        /// not loaded here, so it stays null until LoadObjectGroupRow is called on it.
        /// </summary>
        public void LoadObjectRow(int objectId)
        {
            ObjectRow = new ObjectRow(TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Objects Where ID = ?", new object[] { objectId }).Tables[0].Rows[0]);
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called by every setter, including during construction, when no handler is attached and
        /// nothing is raised.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
