/*
 * Holds one product balance record as a bindable model. Each public lower-case property wraps a
 * capitalised field and raises PropertyChanged under its own name when set. TmpQuantity is the
 * exception: its setter only range-checks a new value against quantity and announces it through
 * PropertyChanging (carrying old and new values) and PropertyChanged. The stored value changes
 * only through TmpQuantitySource, which raises nothing. Clone copies the record into a fresh
 * instance through the same setters.
 */
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models
{
    public class Balance : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing fields use capitalised names and their properties use lower-case ones; the
        /// lower-case names are what OnPropertyChanged reports, so bindings have to use those.
        /// </summary>
        long BalanceId;
        string Tin;
        long TaxpayerStoreId;
        string Name;
        string KpvedCode;
        string TnvedCode;
        string GtinCode;
        long ProductId;
        string MeasureUnitCode;
        double UnitPrice;
        string ManufactureOrImportDocNumber;
        string ProductNumberInImportDoc;
        string ProductNameInImportDoc;
        string PhysicalLabel;
        bool CanExport;
        double Quantity;
        /// <summary>
        /// Backing value for both TmpQuantity and TmpQuantitySource; only the TmpQuantitySource
        /// setter ever writes it.
        /// </summary>
        double tmpQuantity;
        double lastTmpQuantity;
        long ProjectCode;
        string PinCode;
        double SpiritPercent;

        public long balanceId
        {
            get { return BalanceId; }
            set { BalanceId = value; OnPropertyChanged("balanceId"); }
        }
        public string tin
        {
            get { return Tin; }
            set { Tin = value; OnPropertyChanged("tin"); }
        }
        public long taxpayerStoreId
        {
            get { return TaxpayerStoreId; }
            set { TaxpayerStoreId = value; OnPropertyChanged("taxpayerStoreId"); }
        }
        public string name
        {
            get { return Name; }
            set { Name = value; OnPropertyChanged("name"); }
        }
        public string kpvedCode
        {
            get { return KpvedCode; }
            set { KpvedCode = value; OnPropertyChanged("kpvedCode"); }
        }
        public string tnvedCode
        {
            get { return TnvedCode; }
            set { TnvedCode = value; OnPropertyChanged("tnvedCode"); }
        }
        public string gtinCode
        {
            get { return GtinCode; }
            set { GtinCode = value; OnPropertyChanged("gtinCode"); }
        }
        public long productId
        {
            get { return ProductId; }
            set { ProductId = value; OnPropertyChanged("productId"); }
        }
        public string measureUnitCode
        {
            get { return MeasureUnitCode; }
            set { MeasureUnitCode = value; OnPropertyChanged("measureUnitCode"); }
        }
        public double unitPrice
        {
            get { return UnitPrice; }
            set { UnitPrice = value; OnPropertyChanged("unitPrice"); }
        }
        public string manufactureOrImportDocNumber
        {
            get { return ManufactureOrImportDocNumber; }
            set { ManufactureOrImportDocNumber = value; OnPropertyChanged("manufactureOrImportDocNumber");}
        }
        public string productNumberInImportDoc
        {
            get { return ProductNumberInImportDoc; }
            set { ProductNumberInImportDoc = value; OnPropertyChanged(nameof(productNumberInImportDoc)); }
        }
        public string productNameInImportDoc
        {
            get { return ProductNameInImportDoc; }
            set { ProductNameInImportDoc = value; OnPropertyChanged(nameof(productNameInImportDoc)); }
        }
        public string physicalLabel
        {
            get { return PhysicalLabel; }
            set { PhysicalLabel = value; OnPropertyChanged(nameof(physicalLabel)); }
        }
        public bool canExport
        {
            get { return CanExport; }
            set { CanExport = value; OnPropertyChanged("canExport"); }
        }
        public double quantity
        {
            get { return Quantity; }
            set { Quantity = value; OnPropertyChanged("quantity"); }
        }
        /// <summary>
        /// The getter reads the backing value, but the setter never writes tmpQuantity, so the
        /// value read back changes only once TmpQuantitySource is assigned.
        /// </summary>
        public double TmpQuantity
        {
            get { return tmpQuantity; }
            set
            {

                // Values outside 0..quantity are dropped with no event. With quantity 5, setting 7
                // or -1 does nothing, while setting 3 raises PropertyChanging with the current
                // value and 3, then PropertyChanged.
                if ((value <= quantity) && (value >= 0))
                {
                    double old = tmpQuantity;
                    OnPropertyChanging("TmpQuantity", old, value);
                    OnPropertyChanged("TmpQuantity");
                }

            }
        }
        /// <summary>
        /// Reads and writes the same field as TmpQuantity, but with no range check and no event, so
        /// bindings to TmpQuantity are not told about this change.
        /// </summary>
        public double TmpQuantitySource
        {
            get { return tmpQuantity; }
            set { tmpQuantity = value;}
        }
        public double LastTmpQuantity
        {
            get { return lastTmpQuantity; }
            set { lastTmpQuantity = value; OnPropertyChanged(nameof(LastTmpQuantity)); }
        }
        public long projectCode
        {
            get { return ProjectCode; }
            set { ProjectCode = value; OnPropertyChanged(nameof(projectCode)); }
        }
        public string pinCode
        {
            get { return PinCode; }
            set { PinCode = value; OnPropertyChanged(nameof(pinCode)); }
        }
        public double spiritPercent
        {
            get { return SpiritPercent; }
            set { SpiritPercent = value; OnPropertyChanged(nameof(spiritPercent)); }
        }
        /// <summary>
        /// At construction quantity is still 0, so assigning 0 passes the range check; no handlers
        /// are attached yet, and tmpQuantity keeps its default 0.
        /// </summary>
        public Balance()
        {
            TmpQuantity = 0;
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raised only from OnPropertyChanging, which in this class only the TmpQuantity setter
        /// calls, always before its PropertyChanged.
        /// </summary>
        public event MyPropertyChangingEventHandler PropertyChanging;
        /// <summary>
        /// Both raisers do nothing when no handler is subscribed, because of the null-conditional
        /// invoke.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
        public void OnPropertyChanging(string prop, object _old, object _new)
        {
            PropertyChanging?.Invoke(this, new MyPropertyChangingEventArgs(prop, _old, _new));
        }

        RelayCommand sendSntCommand;
        public RelayCommand SendSntCommand
        {
            get
            {
                return sendSntCommand ??
                  (sendSntCommand = new RelayCommand(obj =>
                  {
                  }));
            }
        }


        /// <summary>
        /// Copies through the public setters, so each assignment raises events on the new, still
        /// unsubscribed object. quantity is set before TmpQuantity so that the range check compares
        /// against the copied quantity.
        /// </summary>
        public Balance Clone()
        {
            var b = new Balance();
            b.balanceId = balanceId;
            b.canExport = canExport;
            b.gtinCode = gtinCode;
            b.kpvedCode = kpvedCode;
            b.manufactureOrImportDocNumber = manufactureOrImportDocNumber;
            b.measureUnitCode = measureUnitCode;
            b.name = name;
            b.physicalLabel = physicalLabel;
            b.pinCode = pinCode;
            b.productId = productId;
            b.productNameInImportDoc = productNameInImportDoc;
            b.productNumberInImportDoc = productNumberInImportDoc;
            b.projectCode = projectCode;
            b.quantity = quantity;
            b.spiritPercent = spiritPercent;
            b.taxpayerStoreId = taxpayerStoreId;
            b.tin = tin;
            b.TmpQuantity = TmpQuantity;
            b.tnvedCode = tnvedCode;
            b.unitPrice = unitPrice;
            return b;
        }
        /// <summary>
        /// Signature for PropertyChanging; its args carry the property name, old value and new
        /// value that OnPropertyChanging passes in.
        /// </summary>
        public delegate void MyPropertyChangingEventHandler(object sender, MyPropertyChangingEventArgs e);
    }
}
