/*
 * Loads warehouse operations from the Operations table through GlobalData.WHPro.dbApp and groups
 * them into documents. GetAcctsByDates finds the document numbers of one operation type in a time
 * span. GetOperationRows turns one document's rows into OperationRow objects. MyOperationInfo
 * merges the rows of one or more documents and looks up the partner, object, operator and currency
 * of the first row. It then fetches the linked document number for the value of
 * SessionDataManagerFacade.getSessionTin() and publishes it through SntNumber with a change
 * notification.
 */
using TelbebexUtilityCenter;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using InvoiceKazakhstan.Facades;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Строка операции склада (таблица Operations): одна позиция продажи или поставки
    /// </summary>
    public class OperationRow
    {
        public int Id { get; set; }
        public int OperType { get; set; }
        public int Acct { get; set; }
        public int GoodId { get; set; }
        public int PartnerId { get; set; }
        public int ObjectId { get; set; }
        public int OperatorId { get; set; }
        public double Qtty { get; set; }
        public double PriceIn { get; set; }
        public double PriceOut { get; set; }
        public int CurrencyId { get; set; }
        public DateTime Date { get; set; }
        public DateTime UserRealTime { get; set; }
        public GoodRow GoodRow { get; set; }

        /// <summary>
        /// Field&lt;T&gt; casts the stored value directly, so each column must hold exactly int,
        /// double or DateTime and never DBNull; a null or differently typed column throws here.
        /// </summary>
        public OperationRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            OperType = _row.Field<int>("OperType");
            Acct = _row.Field<int>("Acct");
            GoodId = _row.Field<int>("GoodID");
            PartnerId = _row.Field<int>("PartnerID");
            ObjectId = _row.Field<int>("ObjectID");
            OperatorId = _row.Field<int>("OperatorID");
            Qtty = _row.Field<double>("Qtty");
            PriceIn = _row.Field<double>("PriceIn");
            PriceOut = _row.Field<double>("PriceOut");
            CurrencyId = _row.Field<int>("CurrencyID");
            Date = _row.Field<DateTime>("Date");
            UserRealTime = _row.Field<DateTime>("UserRealTime");
        }

        /// <summary>
        /// Номера документов данного типа операции (2 - продажа, 1 - поставка), проведённых в
        /// период (по времени записи UserRealTime, включая обе границы)
        /// </summary>
        public static List<int> GetAcctsByDates(DateTime _from, DateTime _to, int _operType)
        {
            var accts = new List<int>();
            // The three ? placeholders are bound in order: operation type, then the lower and
            // upper UserRealTime bounds. DISTINCT leaves one entry per document even when it has
            // many lines.
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select DISTINCT Acct From Operations Where OperType = ? AND UserRealTime >= ? AND UserRealTime <= ? Order By Acct",
                new object[] { _operType, _from, _to }).Tables[0];
            foreach (DataRow dr in table.Rows)
                accts.Add(Convert.ToInt32(dr["Acct"]));
            return accts;
        }

        /// <summary>
        /// Строки документа в порядке записи
        /// </summary>
        public static List<OperationRow> GetOperationRows(int _acct, int _operType)
        {
            var rows = new List<OperationRow>();
            // Sorting by ID keeps lines in the order they were written, and MyOperationInfo takes
            // its lookups from the first of these rows.
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Operations Where Acct = ? AND OperType = ? Order By ID",
                new object[] { _acct, _operType }).Tables[0];
            foreach (DataRow dr in table.Rows)
                rows.Add(new OperationRow(dr));
            return rows;
        }

        public void LoadGoodRow(int _goodId)
        {
            // Fills GoodRow from the Goods row whose ID is the argument, not from the GoodId
            // property. Rows[0] throws when no such good exists.
            GoodRow = new GoodRow(GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Goods Where ID = ?", new object[] { _goodId }).Tables[0].Rows[0]);
        }
    }

    /// <summary>
    /// Продажа или поставка склада с её строками, партнёром, объектом, оператором и валютой.
    /// Объединённая продажа собирает строки всех своих исходных документов под наибольшим номером.
    /// </summary>
    public class MyOperationInfo : INotifyPropertyChanged
    {
        private string sntNumber;

        public int Acct { get; set; }
        public int OperType { get; set; }
        public DateTime Date { get; set; }
        public List<OperationRow> OperationRows { get; set; } = new List<OperationRow>();
        public UserRow OperatorRow { get; set; } = new UserRow();
        public PartnerRow PartnerRow { get; set; } = new PartnerRow();
        public ObjectRow ObjectRow { get; set; } = new ObjectRow();
        public CurrencyRow CurrencyRow { get; set; } = new CurrencyRow();
        /// <summary>
        /// Сумма документа: по ценам продажи для продаж, по ценам поставки для поставок
        /// </summary>
        public double TotalAmount { get; set; }
        /// <summary>
        /// Номер документа (СНТ или ЭСФ), связанного с этой операцией; пусто, если связи нет
        /// </summary>
        public string SntNumber { get { return sntNumber; } set { sntNumber = value; OnPropertyChanged("SntNumber"); } }

        /// <summary>
        /// A single document is handled as a merge of one, so both constructors share the same
        /// loading path.
        /// </summary>
        public MyOperationInfo(int _acct, int _operType) : this(new List<int> { _acct }, _operType) { }

        public MyOperationInfo(List<int> _accts, int _operType)
        {
            // The merged operation takes the largest number, for example {5, 9} gives Acct 9. An
            // empty list gives 0, which avoids Max throwing on an empty sequence.
            Acct = _accts.Count > 0 ? _accts.Max() : 0;
            OperType = _operType;
            // Loading in descending order puts the highest-numbered document's rows first, so the
            // lookups below use that document's partner, object, operator and currency.
            foreach (int acct in _accts.OrderByDescending(a => a))
                OperationRows.AddRange(OperationRow.GetOperationRows(acct, _operType));
            // With no rows, the party fields keep their empty defaults, Date stays default,
            // TotalAmount is 0 and SntNumber is never looked up.
            if (OperationRows.Count == 0)
                return;

            var db = GlobalData.WHPro.dbApp;
            OperationRow first = OperationRows[0];
            Date = OperationRows.Max(r => r.Date);
            // Type 1 sums Qtty × PriceIn and every other type sums Qtty × PriceOut, so rows 2 ×
            // 100 and 3 × 50 give 350.
            TotalAmount = OperationRows.Sum(r => r.Qtty * (_operType == 1 ? r.PriceIn : r.PriceOut));
            // Each lookup replaces the default empty row only when a match is found, so a missing
            // partner, object, user or currency leaves an empty object rather than null.
            var partners = db.ExecuteDataset("Direct Select * From Partners Where ID = ?", new object[] { first.PartnerId }).Tables[0];
            if (partners.Rows.Count > 0) PartnerRow = new PartnerRow(partners.Rows[0]);
            var objects = db.ExecuteDataset("Direct Select * From Objects Where ID = ?", new object[] { first.ObjectId }).Tables[0];
            if (objects.Rows.Count > 0) ObjectRow = new ObjectRow(objects.Rows[0]);
            var users = db.ExecuteDataset("Direct Select * From Users Where ID = ?", new object[] { first.OperatorId }).Tables[0];
            if (users.Rows.Count > 0) OperatorRow = new UserRow(users.Rows[0]);
            var currencies = db.ExecuteDataset("Direct Select * From Currencies Where ID = ?", new object[] { first.CurrencyId }).Tables[0];
            if (currencies.Rows.Count > 0) CurrencyRow = new CurrencyRow(currencies.Rows[0]);
            // Assigning through the property raises PropertyChanged for SntNumber. The lookup uses
            // the merged Acct, so a merged sale is linked under its largest document number.
            SntNumber = InvoiceKZDocumentsInfoRow.GetDocumentNumber(Acct, _operType, SessionDataManagerFacade.getSessionTin());
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }
}
