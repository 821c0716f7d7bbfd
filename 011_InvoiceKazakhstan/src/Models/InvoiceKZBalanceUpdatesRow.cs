/*
 * Represents one InvoiceKZBalanceUpdates record as a bindable object whose setters raise
 * PropertyChanged. Each record is a log entry that ties a BalanceID and ProductID to an update
 * date, a direction, a MovementDoc and a Tin. Rows load from a DataRow, with text trimmed, or from
 * explicit values. GetLastUpdateRow finds the newest entry for a direction under the current
 * session's Tin. HasBalanceUpdatesRow tests whether an entry with given date, BalanceID, Tin,
 * direction and MovementDoc exists. InsertBalanceUpdatesRow writes a new entry.
 */
using Operations;
using System;
using System.ComponentModel;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class InvoiceKZBalanceUpdatesRow : INotifyPropertyChanged
    {
        /// <summary>
        /// Raised by every property setter through OnPropertyChanged.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        private long id;
        private long balanceId;
        private long productId;
        private long taxpayerStoreId;
        private string name;
        private string productNameInImportDoc;
        private DateTime updateDate;
        private double unitPrice;
        private string movementDoc;
        private string tin;
        private string direction;
        #region 'Get / Set'

        public long Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }

        public long BalanceId
        {
            get { return balanceId; }
            set { balanceId = value; OnPropertyChanged("BalanceId"); }
        }
        public long ProductId
        {
            get { return productId; }
            set { productId = value; OnPropertyChanged("ProductId"); }
        }

        public long TaxpayerStoreId
        {
            get { return taxpayerStoreId; }
            set { taxpayerStoreId = value; OnPropertyChanged("taxpayerStoreId"); }
        }

        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged("Name"); }
        }

        public string ProductNameInImportDoc
        {
            get { return productNameInImportDoc; }
            set { productNameInImportDoc = value; OnPropertyChanged("ProductNameInImportDoc"); }
        }

        public DateTime UpdateDate
        {
            get { return updateDate; }
            set { updateDate = value; OnPropertyChanged("UpdateDate"); }
        }

        public double UnitPrice
        {
            get { return unitPrice; }
            set { unitPrice = value; OnPropertyChanged("UnitPrice"); }
        }

        public string MovementDoc
        {
            get { return movementDoc; }
            set { movementDoc = value; OnPropertyChanged("MovementDoc"); }
        }

        public string Tin
        {
            get { return tin; }
            set { tin = value; OnPropertyChanged("Tin"); }
        }

        public string Direction
        {
            get { return direction; }
            set { direction = value; OnPropertyChanged("Direction"); }
        }
        #endregion
        /// <summary>
        /// Leaves ids at 0, strings null and UpdateDate at DateTime's default value.
        /// </summary>
        public InvoiceKZBalanceUpdatesRow()
        {

        }
        /// <summary>
        /// Every id column is read with Field&lt;long&gt;, so those columns must arrive as 64-bit
        /// integers. A boxed 32-bit value or DBNull in an id, date or price column makes Field
        /// throw. Null text columns stay null.
        /// </summary>
        public InvoiceKZBalanceUpdatesRow(DataRow _row)
        {
            Id = _row.Field<long>("ID");
            BalanceId = _row.Field<long>("BalanceID");
            ProductId = _row.Field<long>("ProductID");
            TaxpayerStoreId = _row.Field<long>("TaxpayerStoreID");
            Name = _row.Field<string>("Name")?.Trim();
            ProductNameInImportDoc = _row.Field<string>("ProductNameInImportDoc")?.Trim();
            UpdateDate = _row.Field<DateTime>("UpdateDate");
            UnitPrice = _row.Field<double>("UnitPrice");
            MovementDoc = _row.Field<string>("MovementDoc")?.Trim();
            Tin = _row.Field<string>("Tin")?.Trim();
            Direction = _row.Field<string>("Direction")?.Trim();
        }

        /// <summary>
        /// Assigns through the properties, so each value raises PropertyChanged. Strings are stored
        /// untrimmed.
        /// </summary>
        public InvoiceKZBalanceUpdatesRow(long id, long balanceId, long productId, long taxpayerStoreId, string name, string productNameInImportDoc, DateTime updateDate, double unitPrice, string movementDoc, string tin, string direction)
        {
            Id = id;
            BalanceId = balanceId;
            ProductId = productId;
            TaxpayerStoreId = taxpayerStoreId;
            Name = name;
            ProductNameInImportDoc = productNameInImportDoc;
            UpdateDate = updateDate;
            UnitPrice = unitPrice;
            MovementDoc = movementDoc;
            Tin = tin;
            Direction = direction;
        }

        /// <summary>
        /// Invokes the handlers only when at least one is attached. The default empty name signals,
        /// by convention, that all properties changed.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        #region 'DB Calls'
        /// <summary>
        /// Selects the rows with the latest UpdateDate for this direction and the session's Tin.
        /// When several rows share that date, the one with the highest BalanceId is returned.
        /// </summary>
        public static InvoiceKZBalanceUpdatesRow GetLastUpdateRow(String direction)
        {
            // Placeholders are filled by position: direction and Tin for the outer filter, then
            // direction and Tin again for the subquery. That is why the session Tin is fetched
            // twice.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZBalanceUpdates Where Direction = ? and Tin = ? and UpdateDate = " +
                "(Select Max(UpdateDate) From InvoiceKZBalanceUpdates Where Direction = ? and Tin = ? ) Order by BalanceId desc", direction, Facades.SessionDataManagerFacade.getSessionTin(), direction, Facades.SessionDataManagerFacade.getSessionTin());

            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
            {
                return new InvoiceKZBalanceUpdatesRow(_ds.Tables[0].Rows[0]);              
            }
            // With no match, returns a placeholder row that has a fixed early UpdateDate and
            // BalanceId 0, so the method never returns null.
            return new InvoiceKZBalanceUpdatesRow() { UpdateDate = new DateTime (2019,1,1) , BalanceId = 0};
        }

        

        /// <summary>
        /// Id is not in the column list. The ten values must follow the listed column order
        /// exactly.
        /// </summary>
        public static void InsertBalanceUpdatesRow(InvoiceKZBalanceUpdatesRow row)
        {
            string query = "DIRECT INSERT INTO InvoiceKZBalanceUpdates(BalanceID, ProductId, TaxpayerStoreID, Name, ProductNameInImportDoc, UpdateDate, UnitPrice, MovementDoc,Tin,Direction) Values ( ?, ?, ?, ?, ?, ?, ?, ?, ?, ?) ";

                // An empty Name, ProductNameInImportDoc or Tin is sent as null, so the table
                // stores NULL rather than "". MovementDoc and Direction are passed unchanged, even
                // when empty.
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, row.BalanceId, row.ProductId, row.TaxpayerStoreId, string.IsNullOrEmpty(row.Name) ? null : row.Name, 
                    string.IsNullOrEmpty(row.ProductNameInImportDoc) ? null : row.ProductNameInImportDoc, row.UpdateDate, row.UnitPrice, row.MovementDoc, string.IsNullOrEmpty(row.Tin) ? null : row.Tin,row.Direction);           
        }


        /// <summary>
        /// The parameter order (direction, then tin) differs from the query's placeholder order
        /// (Tin, then Direction). The call below passes tin before direction to match the
        /// placeholders.
        /// </summary>
        public static bool HasBalanceUpdatesRow(DateTime updateDate, long balanceId, string direction, string tin, string movementDoc)
        {
            string query = "Direct Select * From InvoiceKZBalanceUpdates Where UpdateDate = ? And BalanceID = ? And Tin = ? And Direction = ? And MovementDoc = ?";
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset(query, updateDate, balanceId, tin, direction,movementDoc);
            // True when any row matches all five values. Several matching rows give the same
            // result as one.
            return _ds.Tables[0].Rows.Count > 0;
        }

        #endregion
    }
}
