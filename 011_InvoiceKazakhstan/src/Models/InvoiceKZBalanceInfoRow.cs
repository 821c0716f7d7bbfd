/*
 * Holds one record of the InvoiceKZBalanceInfo table as a bindable object. Each property setter
 * stores its value and raises PropertyChanged with that property's name, so any bound listener
 * refreshes. An instance is built either from a DataRow, with its text columns trimmed, or from
 * explicit values. Two static queries read the table directly: one finds the highest BalanceID and
 * the other finds the GoodID linked to a given BalanceID. Both queries return 0 when no row
 * matches.
 */
using Operations;
using System;
using System.ComponentModel;
using System.Data;

namespace InvoiceKazakhstan.Models
{
    public class InvoiceKZBalanceInfoRow : INotifyPropertyChanged
    {
        /// <summary>
        /// Raised by every property setter through OnPropertyChanged, with the changed property's
        /// name.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        private int id;
        private int balanceId;
        private int goodId;
        private double containerCapacity;
        private string category;
        private int truOriginCode;
        private string productType;
        private double exciseRate;
        private double containerCountInPack;
        private double quantityInPack;
        private string datamatrix;
        private string tin;
        #region 'Get / Set'

        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }

        public int BalanceId
        {
            get { return balanceId; }
            set { balanceId = value; OnPropertyChanged("BalanceId"); }
        }
        public int GoodId
        {
            get { return goodId; }
            set { goodId = value; OnPropertyChanged("GoodId"); }
        }

        public string Category
        {
            get { return category; }
            set { category = value; OnPropertyChanged("Category"); }
        }

        public double ContainerCapacity
        {
            get { return containerCapacity; }
            set { containerCapacity = value; OnPropertyChanged("ContainerCapacity"); }
        }

        public string Tin
        {
            get { return tin; }
            set { tin = value; OnPropertyChanged("Tin"); }
        }

        public double ExciseRate
        {
            get { return exciseRate; }
            set { exciseRate = value; OnPropertyChanged("ExciseRate"); }
        }

        public int TruOriginCode
        {
            get { return truOriginCode; }
            set { truOriginCode = value; OnPropertyChanged("TruOriginCode"); }
        }

        public string ProductType
        {
            get { return productType; }
            set { productType = value; OnPropertyChanged("ProductType"); }
        }

        public double ContainerCountInPack
        {
            get { return containerCountInPack; }
            set { containerCountInPack = value; OnPropertyChanged("ContainerCountInPack"); }
        }

        public double QuantityInPack
        {
            get { return quantityInPack; }
            set { quantityInPack = value; OnPropertyChanged("QuantityInPack"); }
        }

        public string Datamatrix
        {
            get { return datamatrix; }
            set { datamatrix = value; OnPropertyChanged("Datamatrix"); }
        }
        #endregion
        /// <summary>
        /// Leaves every field at its type default (0 or null), for callers that fill the properties
        /// afterwards.
        /// </summary>
        public InvoiceKZBalanceInfoRow()
        {

        }
        /// <summary>
        /// Columns are read by name. Field&lt;T&gt; throws for an int or double column that holds
        /// DBNull. A null string column stays null, because ?.Trim() skips it instead of failing.
        /// </summary>
        public InvoiceKZBalanceInfoRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            BalanceId = _row.Field<int>("BalanceID");
            GoodId = _row.Field<int>("GoodID");
            Category = _row.Field<string>("Category")?.Trim();
            ContainerCapacity = _row.Field<double>("ContainerCapacity");
            ExciseRate = _row.Field<double>("ExciseRate");
            TruOriginCode = _row.Field<int>("TruOriginCode");
            ProductType = _row.Field<string>("ProductType")?.Trim();
            ContainerCountInPack = _row.Field<double>("ContainerCountInPack");
            QuantityInPack = _row.Field<double>("QuantityInPack");
            Tin = _row.Field<string>("Tin")?.Trim();
            Datamatrix = _row.Field<string>("Datamatrix")?.Trim();
        }

        /// <summary>
        /// Assigns through the properties, so each assignment raises PropertyChanged. Values are
        /// kept exactly as given, with no trimming.
        /// </summary>
        public InvoiceKZBalanceInfoRow(int id, int balanceId, int goodId, string category, double containerCapacity, string tin, double exciseRate, int truOriginCode, string productType, double containerCountInPack, double quantityInPack, string datamatrix)
        {
            Id = id;
            BalanceId = balanceId;
            GoodId = goodId;
            Category = category;
            ContainerCapacity = containerCapacity;
            Tin = tin;
            ExciseRate = exciseRate;
            TruOriginCode = truOriginCode;
            ProductType = productType;
            ContainerCountInPack = containerCountInPack;
            QuantityInPack = quantityInPack;
            Datamatrix = datamatrix;
        }

        #region 'DB Calls'
        /// <summary>
        /// Sorts by BalanceID descending and keeps the first row, so the result is the largest
        /// stored BalanceID. An empty table yields 0. The column is read as int and widened to the
        /// long return type.
        /// </summary>
        public static long GetLastBalanceId()
        {
            long id = 0;
            // The query has no ? placeholders, so ExecuteDataset is called without parameter
            // values.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZBalanceInfo Order by BalanceID desc");
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
            {
                id = (_ds.Tables[0].Rows[0].Field<int>("BalanceID"));
            }
            return id;
        }

        /// <summary>
        /// Returns the GoodID of a row with this BalanceID, or 0 when none exists. The query has no
        /// ORDER BY, so when several rows share the BalanceID the database decides which one comes
        /// first.
        /// </summary>
        public static int GetGoodId(long balanceId)
        {
            int id = 0;
            // The long balanceId fills the single ? placeholder.
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select TOP(1) * From InvoiceKZBalanceInfo Where BalanceID = ?", balanceId);
            if (_ds.Tables.Count > 0 && _ds.Tables[0].Rows.Count > 0)
            {
                id = (_ds.Tables[0].Rows[0].Field<int>("GoodID"));
            }
            return id;
        }
        #endregion

        /// <summary>
        /// Raises the event only when a handler is attached. The default empty name is, by
        /// INotifyPropertyChanged convention, a signal that all properties changed.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
