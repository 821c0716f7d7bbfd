/*
 * Holds bindable model objects whose setters store a value and then report the change through
 * PropertyChanged under the public property's name. Delivery is a flat record of five values.
 * MyInvoiceInfo2 wraps an InvoiceV2 and re-raises three of its change names as its own. Its
 * boolean flags have read-only inverse companions that are announced together with them, as are
 * the two direction checks. Each notification goes out on two events in turn.
 */
using System;
using System.Globalization;

namespace InvoiceKazakhstan.Models
{
    /// <summary>
    /// Each setter writes the field before raising the event, so a handler reading the property
    /// already sees the new value; no setter compares with the old value, so assigning the same
    /// value still notifies.
    /// </summary>
    public class Delivery: System.ComponentModel.INotifyPropertyChanged
    {
        private string AcctId;
        private string TurnoverDate;
        private string PartnerName;
        private string ObjectName;
        private double TotalPrice;

    public string acctId
        {
            get { return AcctId; }
            set { AcctId = value; OnPropertyChanged("acctId"); }
        }
    public string turnoverDate
        {
            get { return TurnoverDate; }
            set { TurnoverDate = value; OnPropertyChanged("turnoverDate"); }
        }
    public string partnerName
        {
            get { return PartnerName; }
            set { PartnerName = value; OnPropertyChanged("partnerName"); }
        }
    public string objectName
        {
            get { return ObjectName; }
            set { ObjectName = value; OnPropertyChanged("objectName"); }
        }
    public double totalPrice
        {
            get { return TotalPrice; }
            set { TotalPrice = value; OnPropertyChanged("totalPrice"); }
        }
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when at least one handler is attached; with none, the call
        /// does nothing.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }




    public class MyInvoiceInfo2 : InvoiceService.InvoiceInfo, System.ComponentModel.INotifyPropertyChanged
    {
        private InvoiceService.InvoiceDirection Direction;
        private string RegistrationNumber;
        private string InvoiceNumber;
        private string WhNumber;
        private string CancelReason;
        private string Additional;
        /// <summary>
        /// Backing field for status; assigning this public field directly changes the value without
        /// raising any notification, unlike the status setter.
        /// </summary>
        public InvoiceService.InvoiceStatus Status;
        private DateTime LastUpdateDate;
        private long InvoiceId;
        private double TotalSum;
        private string title = "Invoice-title";
        /// <summary>
        /// Starts as a fresh InvoiceV2 with no handler attached, since only the Invoice setter
        /// subscribes; both constructors go through that setter.
        /// </summary>
        private InvoiceV2 invoice = new InvoiceV2();
        private Partner partner = new Partner();
        private Object obj = new Object();

        private bool canCreateFixedInvoice;
        private bool canCreateAdditionalInvoice;
        private bool canLinkInvoiceToSale;
        private bool isValidSeller;
        private bool isDetalized;
        private bool withoutTax;
        private bool isNewInvoice;

        public string Title
        {
            get { return title; }
            set { title = value; OnPropertyChanged("Title"); }
        }

        public InvoiceV2 Invoice
        {
            get
            { return invoice; }
            set
            {
                // Detaching from the old invoice keeps a replaced invoice from still raising
                // forwarded notifications through this object; the null checks let Invoice be set
                // to null, which leaves nothing subscribed.
                if(invoice != null)
                {
                    invoice.PropertyChanged -= Invoice_PropertyChanged;
                }
                invoice = value;
                if (invoice != null)
                {
                    invoice.PropertyChanged += Invoice_PropertyChanged;
                }
                
                OnPropertyChanged("Invoice");
            }
        }

        /// <summary>
        /// Relays only totalProductsCount, IsValidSets and IsSendableSets, under the same names but
        /// with this object as sender; any other invoice change stops here.
        /// </summary>
        private void Invoice_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "totalProductsCount")
            {
                this.OnPropertyChanged("totalProductsCount");
            }
            if (e.PropertyName == "IsValidSets")
            {
                this.OnPropertyChanged("IsValidSets");
            }
            if (e.PropertyName == "IsSendableSets")
            {
                this.OnPropertyChanged("IsSendableSets");
            }
        }

        public Partner Partner
        {
            get { return partner; }
            set { partner = value; OnPropertyChanged("Partner"); }
        }

        public Object Object
        {
            get { return obj; }
            set { obj = value; OnPropertyChanged("Object"); }
        }

        public InvoiceService.InvoiceDirection direction
        {
            get { return Direction; }
            // isOutbound and isInbound are computed from direction and have no setters, so their
            // changes must be announced here or bound views would keep stale values.
            set { Direction = value; OnPropertyChanged("direction"); OnPropertyChanged("isOutbound"); OnPropertyChanged("isInbound"); }
        }

        public string registrationNumber
        {
            get {
                return RegistrationNumber;
            }
            set { RegistrationNumber = value; OnPropertyChanged("registrationNumber"); }
        }
        public string invoiceNumber
        {
            get { return InvoiceNumber; }
            set { InvoiceNumber = value; OnPropertyChanged("invoiceNumber"); }
        }
        public string whNumber
        {
            get { return WhNumber; }
            set { WhNumber = value; OnPropertyChanged("whNumber"); }
        }
        public string cancelReason
        {
            get { return CancelReason; }
            set { CancelReason = value; OnPropertyChanged("cancelReason"); }
        }
        public string additional
        {
            get { return Additional; }
            set { Additional = value; OnPropertyChanged("additional"); }
        }
        public InvoiceService.InvoiceStatus status
        {
            get { return Status; }
            set { Status = value; OnPropertyChanged("status"); }
        }
        /// <summary>
        /// The getter returns day.month.year text, so any time of day is not shown. The setter reads
        /// day.month.year text first and otherwise falls back to DateTime.Parse in the current culture.
        /// It throws on null or on text it cannot read, and then nothing is raised.
        /// </summary>
        public string lastUpdateDate
        {
            get { return LastUpdateDate.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture); }
            set { DateTime parsed; LastUpdateDate = DateTime.TryParseExact(value, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out parsed) ? parsed : DateTime.Parse(value); OnPropertyChanged("lastUpdateDate"); }
        }
        public long invoiceId
        {
            get { return InvoiceId; }
            set { InvoiceId = value; OnPropertyChanged("invoiceId"); }
        }
        public double totalSum
        {
            get { return TotalSum; }
            set { TotalSum = value; OnPropertyChanged("totalSum"); }
        }

        public bool CanCreateFixedInvoice
        {
            get { return canCreateFixedInvoice; }
            set { canCreateFixedInvoice = value; OnPropertyChanged("CanCreateFixedInvoice"); }
        }	
        
        public bool CanCreateAdditionalInvoice
        {
            get { return canCreateAdditionalInvoice; }
            set { canCreateAdditionalInvoice = value; OnPropertyChanged("CanCreateAdditionalInvoice"); }
        }


        public bool CanLinkInvoiceToSale
        {
            get { return canLinkInvoiceToSale; }
            set { canLinkInvoiceToSale = value; OnPropertyChanged("CanLinkInvoiceToSale"); }
        }
        public bool IsValidSeller
        {
            get { return isValidSeller; }
            set { isValidSeller = value; OnPropertyChanged("IsValidSeller"); OnPropertyChanged("IsNotValidSeller");
                
            }
        }

        /// <summary>
        /// Read-only inverse with no field of its own, which is why the IsValidSeller setter raises
        /// its name; the bool field defaults to false, so this starts true.
        /// </summary>
        public bool IsNotValidSeller
        {
            get { return !isValidSeller; }
        }

        public bool IsDetalized
        {
            get { return isDetalized; }
            set { isDetalized = value;
                OnPropertyChanged("IsDetalized");
                
            }
        }

        public bool WithoutTax
        {
            get { return withoutTax; }
            set { withoutTax = value;
                OnPropertyChanged("WithoutTax");
                
            }
        }

        public bool IsNewInvoice
        {
            get { return isNewInvoice; }
            set
            {
                isNewInvoice = value;
                OnPropertyChanged("IsNewInvoice");
                OnPropertyChanged("IsNotNewInvoice");
            }
        }

        public bool IsNotNewInvoice
        {
            get { return !isNewInvoice; }
        }

        public bool isOutbound
        {
            // Compares with OUTBOUND only; a direction that is neither named member makes both
            // this and isInbound false.
            get { return direction == InvoiceService.InvoiceDirection.OUTBOUND; }
        }
        public bool isInbound
        {
            get { return direction == InvoiceService.InvoiceDirection.INBOUND; }
        }
        
        private bool isValidCustomer;
        public bool IsValidCustomer
        {
            get { return isValidCustomer; }
            set { isValidCustomer = value; 
                OnPropertyChanged("IsValidCustomer");
                OnPropertyChanged("IsNotValidCustomer");
            }
        }
        public bool IsNotValidCustomer
        {
            get { return !isValidCustomer; }
        }

        private bool isOnSnt;

        public bool IsOnSnt
        {
            get { return isOnSnt; }
            set { isOnSnt = value;
                OnPropertyChanged("IsOnSnt");
                OnPropertyChanged("IsNotOnSnt");
            }
        }

        public bool IsNotOnSnt
        {
            get { return !isOnSnt; }
        }

        /// <summary>
        /// Assigns a new InvoiceV2 through the setter so the forwarding handler is attached, and
        /// the unsubscribed one from the field initializer is dropped; direction and the date keep
        /// their type defaults.
        /// </summary>
        public MyInvoiceInfo2()
        {
            Invoice = new InvoiceV2();
        }

        /// <summary>
        /// Passing null leaves Invoice null with nothing subscribed.
        /// </summary>
        public MyInvoiceInfo2(InvoiceV2 _invoice)
        {
            Invoice = _invoice;
            
            direction = InvoiceService.InvoiceDirection.INBOUND;
            // Goes through the lastUpdateDate setter, which reads this text back with the exact
            // format, so the stored value is today at midnight.
            lastUpdateDate = DateTime.Now.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// A second notification event, raised for every change with the same property name as
        /// PropertyChanged.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler MyPropertyChanged;
        
        /// <summary>
        /// Declared with new, so it hides any same-named member inherited from InvoiceInfo;
        /// OnPropertyChanged raises this event, not an inherited one.
        /// </summary>
        public new event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Fires MyPropertyChanged first, then PropertyChanged, each only if a handler is attached
        /// and each with its own event-args object, so both sets of listeners see every change in
        /// the same order.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            if (MyPropertyChanged != null)
                MyPropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
            if (PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(prop));
        }
    }
}
