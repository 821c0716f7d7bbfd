// The warehouse side of the documents: sales and deliveries with their rows and goods, the
// parties they name, the module's document records, and the small MVVM pieces the views use.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Input;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.SntWebService;
using TelbebexUtilityCenter;

namespace InvoiceKazakhstan.Models
{
    /// <summary>A command that runs an action, enabled while its condition holds.</summary>
    public class RelayCommand : ICommand
    {
        private readonly Action<object> execute;
        private readonly Func<object, bool> canExecute;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public bool CanExecute(object parameter) { return canExecute == null || canExecute(parameter); }
        public void Execute(object parameter) { execute(parameter); }
    }

    /// <summary>A property change that carries the old and new values.</summary>
    public class MyPropertyChangingEventArgs : PropertyChangingEventArgs
    {
        public object OldValue { get; }
        public object NewValue { get; }
        public MyPropertyChangingEventArgs(string propertyName, object oldValue, object newValue) : base(propertyName)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }
    }

    /// <summary>An item of the editor's navigation list: a section with its icon and sub-items.</summary>
    public class NavItem : NotifyModel
    {
        private bool isSelected, isVisibleSubItems;
        private NavItem selectedSubItem;
        private string notification;
        public string FullTittle { get; set; }
        public string ShortTittle { get; set; }
        public string LargeIconPath { get; set; }
        public ObservableCollection<NavItem> subItems { get; set; } = new ObservableCollection<NavItem>();
        public bool IsSelected { get { return isSelected; } set { isSelected = value; OnPropertyChanged("IsSelected"); } }
        public bool IsVisibleSubItems { get { return isVisibleSubItems; } set { isVisibleSubItems = value; OnPropertyChanged("IsVisibleSubItems"); } }
        public NavItem SelectedSubItem { get { return selectedSubItem; } set { selectedSubItem = value; OnPropertyChanged("SelectedSubItem"); } }
        public string Notification { get { return notification; } set { notification = value; OnPropertyChanged("Notification"); } }
        /// <summary>The icon is an image beside the program (Images folder).</summary>
        public void setLargeIcon(string imageName)
        {
            LargeIconPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Images", imageName);
        }
    }

    /// <summary>A tab with its header and content.</summary>
    public class MyTabItem<THeader, TContent>
    {
        public THeader Header { get; set; }
        public TContent Content { get; set; }
    }

    /// <summary>The date range and direction a list of documents is filtered by.</summary>
    [System.Xml.Serialization.XmlType("CriteriaBase")]
    public class Criteria : NotifyModel
    {
        private DateTime _dateFrom = DateTime.Today, _dateTo = DateTime.Now;
        private InvoiceDirection _direction;
        public DateTime dateFrom { get { return _dateFrom; } set { _dateFrom = value; OnPropertyChanged("dateFrom"); } }
        public DateTime dateTo { get { return _dateTo; } set { _dateTo = value; OnPropertyChanged("dateTo"); } }
        public InvoiceDirection direction { get { return _direction; } set { _direction = value; OnPropertyChanged("direction"); } }
    }

    public class Partner { public int Id { get; set; } }
    public class Object { public int Id { get; set; } }
    public class RegistrationObject { public int Id { get; set; } public string Name { get; set; } }

    /// <summary>An operator (warehouse user) a document is posted by.</summary>
    public class Operator
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public override string ToString() { return Name; }
    }

    /// <summary>A payment type of the warehouse.</summary>
    public class PaymentType
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public int PaymentMethod { get; set; }
        public override string ToString() { return Name; }
    }

    /// <summary>An SNT with its state at the service and its warehouse sale or delivery.</summary>
    public class MySntInfo : NotifyModel
    {
        private SntV1 snt;
        private SntStatus _status;
        private double _totalSum;
        private string _whNumber, _registrationNumber;
        public MySntInfo() : this(new SntV1()) { }
        public MySntInfo(SntV1 snt) { this.snt = snt; }
        public SntV1 Snt { get { return snt; } set { snt = value; OnPropertyChanged("Snt"); } }
        public long sntId { get; set; }
        public string registrationNumber { get { return _registrationNumber; } set { _registrationNumber = value; OnPropertyChanged("registrationNumber"); } }
        public SntStatus status { get { return _status; } set { _status = value; OnPropertyChanged("status"); } }
        public string cancelReason { get; set; }
        public SntDirection direction { get; set; }
        /// <summary>The date of the last change at the service, as dd.MM.yyyy text.</summary>
        public string lastUpdateDate { get; set; }
        public double totalSum { get { return _totalSum; } set { _totalSum = value; OnPropertyChanged("totalSum"); } }
        /// <summary>The warehouse document number (account) the SNT belongs to.</summary>
        public string whNumber { get { return _whNumber; } set { _whNumber = value; OnPropertyChanged("whNumber"); } }
        public Partner Partner { get; set; } = new Partner();
        public Object Object { get; set; } = new Object();
        public bool IsDetalized { get; set; }
        public bool IsNewSnt { get; set; }
        /// <summary>Whether a fixed SNT can be made of this one (set as the SNTs are loaded).</summary>
        public bool CanCreateFixedSnt { get; set; }
    }

    /// <summary>The invoice of the older editor (MainWindow).</summary>
    public class MyInvoiceInfo : NotifyModel
    {
        public InvoiceV2 invoice { get; set; } = new InvoiceV2();
        public InvoiceDirection direction { get; set; }
        public InvoiceStatus invoiceStatus { get; set; }
        public Object myObject { get; set; } = new Object();
        public Partner myPartner { get; set; } = new Partner();
        /// <summary>The names of the customer and seller.</summary>
        public string customer { get; set; }
        public string seller { get; set; }
        public string turnoverNum { get; set; }
    }

    /// <summary>A code of the unit of measure (InvoiceKZMeasureUnits).</summary>
    public class InvoiceKZMeasureUnitsRow
    {
        public string Code { get; set; }
        public string NameRu { get; set; }
        public InvoiceKZMeasureUnitsRow(DataRow row)
        {
            Code = row.Field<string>("Code")?.Trim();
            NameRu = row.Field<string>("NameRu")?.Trim();
        }
    }
}
