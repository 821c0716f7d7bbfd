/*
 * Models one InvoiceKZGoodsInfo record as a bindable object: the product details stored for a
 * GoodID, such as codes, category, excise and packaging data. Category holds the name of an
 * SntProductCategory member, and SntCategory parses it. The Is...Visible properties derive from
 * that category which form fields apply, so setting Category also raises change notices for all of
 * them. Rows come from a DataRow, from explicit values, or from a WhProduct or BalanceExtended
 * selection. Static and instance methods read and write the table by GoodID and Name or by ID, and
 * deletion only sets the IsDeleted flag.
 */
using InvoiceKazakhstan.ENUMs;
using Operations;
using System;
using System.ComponentModel;
using System.Data;


namespace InvoiceKazakhstan.Models
{
    public class InvoiceKZGoodsInfoRow : INotifyPropertyChanged
    {
        /// <summary>
        /// Raised by setters; Category and IsDefault raise it for several names at once.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        private int id;
        private string name;
        private int goodId;
        /// <summary>
        /// Starts as the GENERAL member name, so SntCategory and the visibility properties can be
        /// read on a new row before any Category is assigned.
        /// </summary>
        private string category = SntProductCategory.GENERAL.ToString();
        private double containerCapacity;
        private string tnvedCode;
        private string kpvedCode;
        private string gtin;
        private string measureUnitCode;
        private double exciseRate;
        private string pinCode;
        private int truOriginCode;
        private string tnvedName;
        private double spiritPercent;
        private string productType;
        private double containerCountInPack;
        private double quantityInPack;
        /// <summary>
        /// The IsDefault, IsIgnored, IsDeleted and IsVS flags are kept as integers to match the
        /// table columns. IsDefaultBool maps IsDefault to bool.
        /// </summary>
        private int isDefault;
        private int isIgnored;
        private int isDeleted;
        private string datamatrix;
        private int isVS;
        #region 'Get / Set'

        public int Id
        {
            get { return id; }
            set { id = value; OnPropertyChanged("Id"); }
        }

        public string Name
        {
            get { return name; }
            set { name = value; OnPropertyChanged("Name"); }
        }
        public int GoodId
        {
            get { return goodId; }
            set { goodId = value; OnPropertyChanged("GoodId"); }
        }

        public string Category
        {
            get { return category; }
            set
            {
                // Every derived property below reads SntCategory, which parses this string. For
                // that reason all eight derived names are announced together with Category.
                category = value;
                OnPropertyChanged("Category");
                OnPropertyChanged("SntCategory");
                OnPropertyChanged("IsContainerCapacityVisible");
                OnPropertyChanged("IsMeasureVisible");
                OnPropertyChanged("IsPinCodeVisible");
                OnPropertyChanged("IsSpiritPercentVisible");
                OnPropertyChanged("IsProductTypeVisible");
                OnPropertyChanged("IsContainerCountInPackVisible");
                OnPropertyChanged("IsQuantityInPackVisible");
            }
        }

        /// <summary>
        /// Parses Category by exact member name with the case-sensitive Enum.Parse overload. A null
        /// Category, or an unknown text such as "general", makes it throw. Every visibility
        /// property then fails the same way.
        /// </summary>
        public SntProductCategory SntCategory
        {
            get
            {
                return (SntProductCategory) Enum.Parse(typeof(SntProductCategory), Category);
            }
        }

        public double ContainerCapacity
        {
            get { return containerCapacity; }
            set { containerCapacity = value; OnPropertyChanged("ContainerCapacity"); }
        }

        public string TnvedCode
        {
            get { return tnvedCode; }          
            set {tnvedCode = value; OnPropertyChanged("TnvedCode"); }
        }

        public string KpvedCode
        {
            get { return kpvedCode; }       
            set {kpvedCode = value; OnPropertyChanged("KpvedCode");}
        }

        public string Gtin
        {
            get { return gtin; }    
            set {gtin = value; OnPropertyChanged("Gtin"); }
        }

        public string MeasureUnitCode
        {
            get { return measureUnitCode; }     
            set {measureUnitCode = value; OnPropertyChanged("MeasureUnitCode"); }
        }

        public double ExciseRate
        {
            get { return exciseRate; }
            set { exciseRate = value; OnPropertyChanged("ExciseRate"); }
        }

        public string PinCode
        {
            get { return pinCode; }        
            set {pinCode = value; OnPropertyChanged("PinCode"); }
        }

        public int TruOriginCode
        {
            get { return truOriginCode; }          
            set {truOriginCode = value; OnPropertyChanged("TruOriginCode"); }
        }

        public string TnvedName
        {
            get { return tnvedName; }          
            set {tnvedName = value; OnPropertyChanged("TnvedName"); }
        }

        public double SpiritPercent
        {
            get { return spiritPercent; }        
            set {spiritPercent = value; OnPropertyChanged("SpiritPercent"); }
        }

        public string ProductType
        {
            get { return productType; }        
            set {productType = value; OnPropertyChanged("ProductType"); }
        }

        public double ContainerCountInPack
        {
            get { return containerCountInPack; }
            set
            {
                containerCountInPack = value;
                OnPropertyChanged("ContainerCountInPack");
            }
        }

        public double QuantityInPack
        {
            get { return quantityInPack; }
            set { quantityInPack = value; OnPropertyChanged("QuantityInPack"); }
        }

        public int IsDefault
        {
            get { return isDefault; }
            // IsDefaultBool derives from this field, so its change is announced as well.
            set { isDefault = value; OnPropertyChanged("IsDefault"); OnPropertyChanged("IsDefaultBool"); }
        }
        public bool IsDefaultBool
        {
            // Only the value 1 reads as true. Any other number, such as 0 or 2, reads as false.
            get => isDefault == 1;
        }
        public int IsIgnored
        {
            get { return isIgnored; }
            set { isIgnored = value; OnPropertyChanged("IsIgnored"); }
        }

        public int IsDeleted
        {
            get { return isDeleted; }
            set { isDeleted = value; OnPropertyChanged("IsDeleted"); }
        }
        public string Datamatrix
        {
            get { return datamatrix; }
            set { datamatrix = value; OnPropertyChanged("Datamatrix"); }
        }

        public int IsVS
        {
            get { return isVS; }
            set { isVS = value; OnPropertyChanged("IsVS"); }
        }

        /// <summary>
        /// Shown for ALCOHOLBEER and ALCOHOLEXCEPTBEER. For ALCOHOLBEER this property,
        /// IsMeasureVisible, IsProductTypeVisible and IsContainerCountInPackVisible are true, while
        /// PIN, spirit percent and QuantityInPack stay hidden.
        /// </summary>
        public bool IsContainerCapacityVisible //Объем тары
        {
            get
            {
                return (SntCategory == SntProductCategory.ALCOHOLBEER || SntCategory == SntProductCategory.ALCOHOLEXCEPTBEER);
            }
        }

        /// <summary>
        /// Includes GENERAL, so a freshly created row shows only the measure field and none of the
        /// category-specific ones. ALCOHOLEXCEPTBEER is not listed, so for it capacity, PIN, spirit
        /// percent and product type show but the measure does not.
        /// </summary>
        public bool IsMeasureVisible //Объем
        {
            get
            {
                return ((SntCategory == SntProductCategory.GENERAL) || (SntCategory == SntProductCategory.ALCOHOLBEER)
                    || (SntCategory == SntProductCategory.OIL) || (SntCategory == SntProductCategory.BIOFUEL)
                    || (SntCategory == SntProductCategory.TOBACCO) || (SntCategory == SntProductCategory.EXPORTCONTROL));
            }
        }

        /// <summary>
        /// For TOBACCO the PIN shows together with the measure and QuantityInPack. For OIL the PIN
        /// and the measure show.
        /// </summary>
        public bool IsPinCodeVisible //Код PIN
        {
            get
            {
                return (SntCategory == SntProductCategory.ETHANOL || SntCategory == SntProductCategory.ALCOHOLEXCEPTBEER
                    || SntCategory == SntProductCategory.OIL || SntCategory == SntProductCategory.WINEMATERIAL
                    || SntCategory == SntProductCategory.TOBACCO);
            }
        }

        /// <summary>
        /// True only for ETHANOL and ALCOHOLEXCEPTBEER. ETHANOL also shows the PIN but not the
        /// measure or the container capacity.
        /// </summary>
        public bool IsSpiritPercentVisible => SntCategory == SntProductCategory.ETHANOL || SntCategory == SntProductCategory.ALCOHOLEXCEPTBEER;

        public bool IsProductTypeVisible //Вид
        {
            get
            {
                return (SntCategory == SntProductCategory.ALCOHOLBEER || SntCategory == SntProductCategory.ALCOHOLEXCEPTBEER);
            }
        }

        /// <summary>
        /// Shown for ALCOHOLBEER alone.
        /// </summary>
        public bool IsContainerCountInPackVisible //Тар в упаковке
        {
            get
            {
                return SntCategory == SntProductCategory.ALCOHOLBEER;
            }
        }

        /// <summary>
        /// Shown for TOBACCO alone.
        /// </summary>
        public bool IsQuantityInPackVisible //Штук в пачке
        {
            get
            {
                return SntCategory == SntProductCategory.TOBACCO;
            }
        }
        #endregion
        /// <summary>
        /// Category keeps its GENERAL default; every other field starts at 0 or null.
        /// </summary>
        public InvoiceKZGoodsInfoRow()
        {

        }
        /// <summary>
        /// Category is taken from the column trimmed. A null column leaves Category null, after
        /// which SntCategory and every visibility property throw when read. Int and double columns
        /// holding DBNull make Field throw.
        /// </summary>
        public InvoiceKZGoodsInfoRow(DataRow _row)
        {
            Id = _row.Field<int>("ID");
            Name = _row.Field<string>("Name")?.Trim();
            GoodId = _row.Field<int>("GoodID");
            Category = _row.Field<string>("Category")?.Trim();
            ContainerCapacity = _row.Field<double>("ContainerCapacity");
            TnvedCode = _row.Field<string>("TnvedCode")?.Trim();
            KpvedCode = _row.Field<string>("KpvedCode")?.Trim();
            Gtin = _row.Field<string>("Gtin")?.Trim();
            MeasureUnitCode = _row.Field<string>("MeasureUnitCode")?.Trim();
            ExciseRate = _row.Field<double>("ExciseRate");
            PinCode = _row.Field<string>("PinCode")?.Trim();
            TruOriginCode = _row.Field<int>("TruOriginCode");
            TnvedName = _row.Field<string>("TnvedName")?.Trim();
            SpiritPercent = _row.Field<double>("SpiritPercent");
            ProductType = _row.Field<string>("ProductType")?.Trim();
            ContainerCountInPack = _row.Field<double>("ContainerCountInPack");
            QuantityInPack = _row.Field<double>("QuantityInPack");
            IsDefault = _row.Field<int>("IsDefault");
            IsIgnored = _row.Field<int>("IsIgnored");
            IsDeleted = _row.Field<int>("IsDeleted");
            Datamatrix = _row.Field<string>("Datamatrix")?.Trim();
            IsVS = _row.Field<int>("IsVS");
        }

        /// <summary>
        /// Each assignment goes through its property, so Category raises its full set of notices.
        /// The two selection constructors below forward here with Id 0.
        /// </summary>
        public InvoiceKZGoodsInfoRow(int id, string name, int goodId, string category, double containerCapacity, string tnvedCode, string kpvedCode, string gtin, string measureUnitCode, double exciseRate, string pinCode, int truOriginCode, string tnvedName, double spiritPercent, string productType, double containerCountInPack, double quantityInPack, int isDefault, int isIgnored,int isDeleted, string datamatrix, int isVS)
        {
            Id = id;
            Name = name;
            GoodId = goodId;
            Category = category;
            ContainerCapacity = containerCapacity;
            TnvedCode = tnvedCode;
            KpvedCode = kpvedCode;
            Gtin = gtin;
            MeasureUnitCode = measureUnitCode;
            ExciseRate = exciseRate;
            PinCode = pinCode;
            TruOriginCode = truOriginCode;
            TnvedName = tnvedName;
            SpiritPercent = spiritPercent;
            ProductType = productType;
            ContainerCountInPack = containerCountInPack;
            QuantityInPack = quantityInPack;
            IsDefault = isDefault;
            IsIgnored = isIgnored;
            IsDeleted = isDeleted;
            Datamatrix = datamatrix;
            IsVS = isVS;
        }

        /// <summary>
        /// Copies a warehouse product's data. Id, IsDefault and IsDeleted are 0, Datamatrix is
        /// empty and IsVS is 1. IsIgnored is 1 only when the product is flagged ignored. Category
        /// is stored as its ToString() text, and tnvedProductName fills TnvedName.
        /// </summary>
        public InvoiceKZGoodsInfoRow(WhProduct selectedWhProduct) : 
            this(0, selectedWhProduct.productName, selectedWhProduct.goodId, selectedWhProduct.Category.ToString(), 
                selectedWhProduct.containerCapacity, selectedWhProduct.tnvedCode, selectedWhProduct.kpvedCode, selectedWhProduct.gtinCode,
                selectedWhProduct.measureCode, selectedWhProduct.exciseRate, selectedWhProduct.pinCode, selectedWhProduct.truOriginCode,
                selectedWhProduct.tnvedProductName, selectedWhProduct.spiritPercent, selectedWhProduct.productionType, selectedWhProduct.containerCountInPack,
                selectedWhProduct.quantityInPack, 0, selectedWhProduct.IsIgnored ? 1 : 0, 0, string.Empty, 1)
        { }

        /// <summary>
        /// Follows the same layout from a balance entry. whProductId fills GoodId,
        /// productNameInImportDoc fills TnvedName, datamatrix is carried over, and IsIgnored,
        /// IsDefault and IsDeleted start at 0 while IsVS is 1.
        /// </summary>
        public InvoiceKZGoodsInfoRow(BalanceExtended selectedBalance) :
            this(0, selectedBalance.name, selectedBalance.whProductId, selectedBalance.category.ToString(),
                selectedBalance.containerCapacity, selectedBalance.tnvedCode, selectedBalance.kpvedCode, selectedBalance.gtinCode,
                selectedBalance.measureUnitCode, selectedBalance.exciseRate, selectedBalance.pinCode, selectedBalance.truOriginCode,
                selectedBalance.productNameInImportDoc, selectedBalance.spiritPercent, selectedBalance.productType, selectedBalance.containerCountInPack,
                selectedBalance.quantityInPack, 0, 0, 0, selectedBalance.datamatrix, 1)
        { }

        #region 'DB Calls' 
        /// <summary>
        /// Counts rows with this GoodID and exact Name. Rows flagged IsDeleted are counted too,
        /// since the query does not filter on that column. The scalar result is cast straight to
        /// int.
        /// </summary>
        public static bool HasGoodsInfo(int id, string name)
        {
            string query = "Direct Select Count(ID) From InvoiceKZGoodsInfo Where GoodID = ? And Name = ?";
            return ((int)TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(query, id, name)) > 0;

        }
        /// <summary>
        /// On a match, copies the first matching row's ID and IsDefault into the passed row, so a
        /// later UpdateRow writes to that record. With no match, sets IsDefault to 1, leaves Id
        /// untouched and returns false. Deleted rows also match.
        /// </summary>
        public static bool HasGoodsInfo(ref InvoiceKZGoodsInfoRow _row)
        {
            string query = "Direct Select * From InvoiceKZGoodsInfo Where GoodID = ? And Name = ?";
            var _ds = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset(query, _row.GoodId, _row.Name);
            if(_ds.Tables.Count>0 && _ds.Tables[0].Rows.Count > 0)
            {
                _row.IsDefault = _ds.Tables[0].Rows[0].Field<int>("IsDefault");
                _row.Id = _ds.Tables[0].Rows[0].Field<int>("ID");
                return true;
            }
            else
            {
                _row.IsDefault = 1;
                return false;
            }
        }

        /// <summary>
        /// Returns the GoodID that ExecuteScalar yields for this Name. Any exception from the query
        /// or from the int cast is swallowed and 0 is returned, so 0 means either no usable result
        /// or a failure.
        /// </summary>
        internal static int GetGoodIdByName(string description)
        {
            try
            {
                string query = @"Direct Select GoodID From InvoiceKZGoodsInfo Where Name = ?";
                return (int)TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(query, description);
            }
            catch (Exception)
            {
            }
            return 0;
        }

        /// <summary>
        /// Updates every row that shares this GoodID, not a single ID. The bool is sent as the
        /// parameter value for the IsIgnored column.
        /// </summary>
        internal static void MarkGoodAsIgnored(int id, bool isIgnored = true)
        {
            string query = @"Direct Update InvoiceKZGoodsInfo Set IsIgnored = ? Where GoodID = ?";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, isIgnored, id);
        }

        /// <summary>
        /// Like MarkGoodAsIgnored, this sets IsVS on every row for the GoodID at once.
        /// </summary>
        internal static void MarkGoodAsVS(int id, bool isVS)
        {
            string query = @"Direct Update InvoiceKZGoodsInfo Set IsVS = ? Where GoodID = ?";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, isVS, id);
        }

        /// <summary>
        /// Clears IsDefault on every row for this GoodID, deleted rows included.
        /// </summary>
        internal static void CleadDefaultByGoodId(int id)
        {
            string query = @"Direct Update InvoiceKZGoodsInfo Set IsDefault = 0 Where GoodID = ?";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, id);
        }
        /// <summary>
        /// ID is left out of the insert. The 21 values must stay in the same order as the 21 listed
        /// columns.
        /// </summary>
        public static void InsertGoodsInfoRow(InvoiceKZGoodsInfoRow row)
        {
            string query = "Direct Insert Into InvoiceKZGoodsInfo(Name ,GoodID ,Category ,ContainerCapacity ,TnvedCode ,KpvedCode ,Gtin ,MeasureUnitCode ,ExciseRate ,PinCode ,TruOriginCode ,TnvedName ,SpiritPercent ,ProductType ,ContainerCountInPack ,QuantityInPack ,IsDefault ,IsIgnored,IsDeleted ,Datamatrix, IsVS) " +
                "Values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, row.Name, row.GoodId, row.Category, row.ContainerCapacity, row.TnvedCode, row.KpvedCode, row.Gtin,
                row.MeasureUnitCode, row.ExciseRate, row.PinCode, row.TruOriginCode, row.TnvedName, row.SpiritPercent, row.ProductType, row.ContainerCountInPack, row.QuantityInPack, row.IsDefault, row.IsIgnored,
                row.IsDeleted, row.Datamatrix, row.IsVS);

        }

        /// <summary>
        /// Soft delete by ID: only the stored IsDeleted becomes 1. This object's IsDeleted property
        /// keeps its current value.
        /// </summary>
        public void DeleteRow()
        {
            string query = "Direct Update InvoiceKZGoodsInfo Set IsDeleted = 1 Where ID = ?";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query, Id);
        }

        /// <summary>
        /// Overwrites every column of the record with this ID from the current property values. Id
        /// fills the last placeholder, after IsVS.
        /// </summary>
        public void UpdateRow()
        {
            string query = "Direct Update InvoiceKZGoodsInfo Set Name=? ,GoodID=? ,Category=? ,ContainerCapacity=? ,TnvedCode=? ,KpvedCode=? ,Gtin=? ,MeasureUnitCode=? ,ExciseRate=? ,PinCode=? ,TruOriginCode=? ,TnvedName=? ,SpiritPercent=? ,ProductType=? ,ContainerCountInPack=? ,QuantityInPack=? ,IsDefault=? ,IsIgnored=? ,IsDeleted=? ,Datamatrix=?, IsVS = ? Where ID = ?";
            TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(query,Name , GoodId , Category , ContainerCapacity , TnvedCode , KpvedCode , Gtin ,MeasureUnitCode , ExciseRate ,
                PinCode , TruOriginCode ,TnvedName , SpiritPercent , ProductType , ContainerCountInPack , QuantityInPack , IsDefault , IsIgnored ,IsDeleted , Datamatrix, IsVS,Id);

        }
        #endregion

        /// <summary>
        /// Invokes the handlers only when at least one is attached. The default empty name signals,
        /// by convention, that all properties changed.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

    }
}
