/*
 * Reads rows of the Goods table into change-notifying GoodRow objects and writes some of their
 * fields back. A row is built from a DataRow and then needs LoadInvoiceKZGoodsInfoList, which
 * attaches its non-deleted profiles and derives IsIgnored and IsVS from them. LoadGoodRowsByString
 * runs both steps for each match. The group, VAT group and type name load only on request, from
 * ids the caller passes in. VatGroupRow maps one VATGroups row, and GoodGroup is a plain tree node
 * holding its child groups.
 */
using TelbebexUtilityCenter;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Запись товара (таблица Goods) с его группой, группой НДС и профилями InvoiceKZGoodsInfo
    /// </summary>
    public class GoodRow : INotifyPropertyChanged
    {
        #region Поля
        private int id;
        private string code;
        private string name;
        private string name2;
        private string measure1;
        private string barCode1;
        private string barCode2;
        private string barCode3;
        private double priceIn;
        private double priceOut2;
        private int taxGroup;
        private int groupId;
        private int goodtype;
        /// <summary>
        /// Both flags are written straight into these fields by LoadInvoiceKZGoodsInfoList, which
        /// bypasses the setters, so deriving them raises no PropertyChanged.
        /// </summary>
        private bool isIgnored;
        private bool isVS;
        #endregion

        #region Свойства
        /// <summary>
        /// Every setter stores the value and raises PropertyChanged with its own property name,
        /// even when the value is unchanged.
        /// </summary>
        public int Id { get { return id; } set { id = value; OnPropertyChanged("Id"); } }
        public string Code { get { return code; } set { code = value; OnPropertyChanged("Code"); } }
        public string Name { get { return name; } set { name = value; OnPropertyChanged("Name"); } }
        public string Name2 { get { return name2; } set { name2 = value; OnPropertyChanged("Name2"); } }
        public string Measure1 { get { return measure1; } set { measure1 = value; OnPropertyChanged("Measure1"); } }
        public string BarCode1 { get { return barCode1; } set { barCode1 = value; OnPropertyChanged("BarCode1"); } }
        public string BarCode2 { get { return barCode2; } set { barCode2 = value; OnPropertyChanged("BarCode2"); } }
        public string BarCode3 { get { return barCode3; } set { barCode3 = value; OnPropertyChanged("BarCode3"); } }
        public double PriceIn { get { return priceIn; } set { priceIn = value; OnPropertyChanged("PriceIn"); } }
        /// <summary>
        /// Розничная цена (вторая цена продажи)
        /// </summary>
        public double PriceOut2 { get { return priceOut2; } set { priceOut2 = value; OnPropertyChanged("PriceOut2"); } }
        /// <summary>
        /// Код группы НДС
        /// </summary>
        public int TaxGroup { get { return taxGroup; } set { taxGroup = value; OnPropertyChanged("TaxGroup"); } }
        public int GroupId { get { return groupId; } set { groupId = value; OnPropertyChanged("GroupId"); } }
        /// <summary>
        /// Тип товара (колонка Type)
        /// </summary>
        public int Goodtype { get { return goodtype; } set { goodtype = value; OnPropertyChanged("Goodtype"); } }
        /// <summary>
        /// Товар игнорируется, когда у него есть профили и все они помечены IsIgnored
        /// </summary>
        public bool IsIgnored { get { return isIgnored; } set { isIgnored = value; OnPropertyChanged("IsIgnored"); } }
        /// <summary>
        /// Товар учитывается в виртуальном складе по профилю по умолчанию
        /// </summary>
        public bool IsVS { get { return isVS; } set { isVS = value; OnPropertyChanged("IsVS"); } }

        /// <summary>
        /// These three stay null until the matching Load method runs, and setting them raises no
        /// notification.
        /// </summary>
        public GoodGroupRow GoodGroup { get; set; }
        public string GoodTypeName { get; set; }
        public VatGroupRow VatGroup { get; set; }
        /// <summary>
        /// Starts empty, so DefaultInfoRow and Clone work on a row whose profiles were never
        /// loaded.
        /// </summary>
        public List<InvoiceKZGoodsInfoRow> InvoiceKZGoodsInfoRowList { get; set; } = new List<InvoiceKZGoodsInfoRow>();

        /// <summary>
        /// Профиль по умолчанию, иначе последний профиль; пустой профиль, когда их нет
        /// </summary>
        public InvoiceKZGoodsInfoRow DefaultInfoRow
        {
            get
            {
                // Default profiles sort first, and among equals the higher Id comes first.
                // Example: profiles with Id 3, 5 (default) and 7 give 5; with no default they give
                // 7. The empty fallback is created anew on each read and is never added to the
                // list.
                return InvoiceKZGoodsInfoRowList.OrderByDescending(r => r.IsDefault).ThenByDescending(r => r.Id).FirstOrDefault() ?? new InvoiceKZGoodsInfoRow();
            }
        }
        #endregion

        #region Конструкторы
        public GoodRow() { }

        /// <summary>
        /// ID, PriceIn, PriceOut2, TaxGroup, GroupID and Type must be non-null, because
        /// Field&lt;int&gt; and Field&lt;double&gt; throw on DBNull. A null string column stays
        /// null after the ?. trim. Profiles, IsIgnored and IsVS are not read here.
        /// </summary>
        public GoodRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Code = _row.Field<string>("Code")?.Trim();
            Name = _row.Field<string>("Name")?.Trim();
            Name2 = _row.Field<string>("Name2")?.Trim();
            Measure1 = _row.Field<string>("Measure1")?.Trim();
            BarCode1 = _row.Field<string>("BarCode1")?.Trim();
            BarCode2 = _row.Field<string>("BarCode2")?.Trim();
            BarCode3 = _row.Field<string>("BarCode3")?.Trim();
            PriceIn = _row.Field<double>("PriceIn");
            PriceOut2 = _row.Field<double>("PriceOut2");
            TaxGroup = _row.Field<int>("TaxGroup");
            GroupId = _row.Field<int>("GroupID");
            Goodtype = _row.Field<int>("Type");
        }
        #endregion

        #region Методы
        /// <summary>
        /// Копия записи для редактирования: поля и список профилей (сами профили общие)
        /// </summary>
        public GoodRow Clone()
        {
            GoodRow clone = (GoodRow)MemberwiseClone();
            // MemberwiseClone copied the event field too, and clearing it keeps edits on the clone
            // from notifying the original's subscribers. GoodGroup and VatGroup remain shared
            // references.
            clone.PropertyChanged = null;
            clone.InvoiceKZGoodsInfoRowList = new List<InvoiceKZGoodsInfoRow>(InvoiceKZGoodsInfoRowList);
            return clone;
        }

        /// <summary>
        /// Товары, у которых код, название или штрихкод содержат строку
        /// </summary>
        public static List<GoodRow> LoadGoodRowsByString(string _text)
        {
            var result = new List<GoodRow>();
            // A null or empty _text gives "%%", which matches any non-null value, so every
            // undeleted good with at least one non-null searched column is returned. Any % or _
            // inside _text acts as a LIKE wildcard.
            string pattern = "%" + _text + "%";
            // The same pattern fills each of the six ? markers, in order.
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From Goods Where Deleted = 0 AND (Code LIKE ? OR Name LIKE ? OR Name2 LIKE ? OR BarCode1 LIKE ? OR BarCode2 LIKE ? OR BarCode3 LIKE ?)",
                new object[] { pattern, pattern, pattern, pattern, pattern, pattern }).Tables[0];
            foreach (DataRow dr in table.Rows)
            {
                var goodRow = new GoodRow(dr);
                // Each match runs one more query, so every returned row has its profiles,
                // IsIgnored and IsVS ready.
                goodRow.LoadInvoiceKZGoodsInfoList(goodRow.Id);
                result.Add(goodRow);
            }
            return result;
        }

        public void LoadGoodGroupRow(int _groupId)
        {
            // Rows[0] throws when no row has the id; LoadVatGroupRow behaves the same way.
            GoodGroup = new GoodGroupRow(GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From GoodsGroups Where ID = ?", new object[] { _groupId }).Tables[0].Rows[0]);
        }

        public void LoadGoodTypeName(int _type)
        {
            // The cast does not check the value: a number with no GoodType member comes out as its
            // digits, so 42 gives "42".
            GoodTypeName = ((Telbebex.Common.CommonModule.GoodType)_type).ToString();
        }

        public void LoadVatGroupRow(int _vatGroupId)
        {
            VatGroup = new VatGroupRow(GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From VATGroups Where ID = ?", new object[] { _vatGroupId }).Tables[0].Rows[0]);
        }

        /// <summary>
        /// Загружает неудалённые профили товара и выводит из них IsIgnored и IsVS
        /// </summary>
        public void LoadInvoiceKZGoodsInfoList(int _goodId)
        {
            // The list is replaced rather than cleared, so repeated calls never accumulate
            // profiles.
            InvoiceKZGoodsInfoRowList = new List<InvoiceKZGoodsInfoRow>();
            var table = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZGoodsInfo Where GoodID = ? AND IsDeleted = 0", new object[] { _goodId }).Tables[0];
            foreach (DataRow dr in table.Rows)
                InvoiceKZGoodsInfoRowList.Add(new InvoiceKZGoodsInfoRow(dr));
            // A good with no profiles is never ignored. Example: IsIgnored values 1 and 1 give
            // true, values 1 and 0 give false, and no rows give false.
            isIgnored = InvoiceKZGoodsInfoRowList.Count > 0 && InvoiceKZGoodsInfoRowList.All(i => i.IsIgnored == 1);
            // Runs after the list is filled, so DefaultInfoRow sees the profiles just loaded.
            isVS = DefaultInfoRow.IsVS == 1;
        }

        /// <summary>
        /// Записывает изменённые поля товара обратно в Goods
        /// </summary>
        public void UpdateRow()
        {
            // Measure1, TaxGroup, GroupID and Type are not written. Null strings go in as empty
            // strings, and the array follows the order of the ? markers.
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Update Goods Set Code = ?, Name = ?, Name2 = ?, BarCode1 = ?, BarCode2 = ?, BarCode3 = ?, PriceIn = ?, PriceOut2 = ? Where ID = ?",
                new object[] { Code ?? "", Name ?? "", Name2 ?? "", BarCode1 ?? "", BarCode2 ?? "", BarCode3 ?? "", PriceIn, PriceOut2, Id });
        }
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }
    }

    /// <summary>
    /// Группа НДС (таблица VATGroups)
    /// </summary>
    public class VatGroupRow
    {
        public int Id { get; set; }
        public string Code { get; set; }
        public string Name { get; set; }
        public double VatValue { get; set; }

        /// <summary>
        /// VATValue must be a non-null double column. Code and Name are trimmed and stay null when
        /// the column is null.
        /// </summary>
        public VatGroupRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Code = _row.Field<string>("Code")?.Trim();
            Name = _row.Field<string>("Name")?.Trim();
            VatValue = _row.Field<double>("VATValue");
        }
    }

    /// <summary>
    /// Узел дерева групп товаров с его подгруппами
    /// </summary>
    public class GoodGroup
    {
        public int Id { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// Neither constructor creates GoodGr, so it stays null until a caller assigns it.
        /// </summary>
        public ObservableCollection<GoodGroup> GoodGr { get; set; }

        public GoodGroup() { }

        public GoodGroup(int id, string name)
        {
            Id = id;
            Name = name;
        }
    }
}
