// The SNT (consignment note) document as the SNT service sends it in sntBody, with the warehouse goods it was built from.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using InvoiceKazakhstan.ENUMs;

namespace InvoiceKazakhstan.Models
{
    /// <summary>Raises PropertyChanged for the models' properties.</summary>
    public abstract class NotifyModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Every model below derives from this class and raises the event from its own property
        /// setters, passing the property name as a string literal. A renamed property therefore
        /// also needs its literal changed, or bindings stop refreshing.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// The default empty name follows the PropertyChangedEventArgs convention for all
        /// properties changed. Setters here call this on every assignment, even when the new value
        /// equals the old one.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
        {
            // The null-conditional call reads the delegate once. It therefore does not fail when
            // nobody has subscribed, nor when the last handler detaches between the check and the
            // call.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
    }

    /// <summary>One status flag of a party (its index is the status value).</summary>
    public class PartyStatus : NotifyModel
    {
        /// <summary>
        /// Only isChecked has a backing field and notifies. type is an auto-property, so changing
        /// it raises no PropertyChanged.
        /// </summary>
        private bool _isChecked;
        /// <summary>
        /// Position of this flag in its array, as NewList assigns it: the flag at index i has type
        /// i.
        /// </summary>
        public int type { get; set; }
        /// <summary>
        /// Each assignment raises isChecked, so a view bound to the flag is told of every change.
        /// </summary>
        public bool isChecked { get { return _isChecked; } set { _isChecked = value; OnPropertyChanged("isChecked"); } }
        /// <summary>
        /// Clone produces an independent flag with the same type and state. The initializer sets
        /// isChecked through its setter, which raises an event that nobody has subscribed to yet.
        /// </summary>
        public PartyStatus Clone() { return new PartyStatus { type = type, isChecked = isChecked }; }
        /// <summary>One flag per value 0..count-1.</summary>
        public static PartyStatus[] NewList(int count)
        {
            // Enumerable.Range(0, count) yields 0 to count-1, so NewList(3) gives flags of type 0,
            // 1 and 2, all unchecked. A count of 0 gives an empty array, and a negative count
            // makes Range throw ArgumentOutOfRangeException.
            return Enumerable.Range(0, count).Select(i => new PartyStatus { type = i }).ToArray();
        }
    }

    /// <summary>
    /// FINAL_CONSUMER has the explicit value 5. Under the PartyStatus rule that a flag's type is
    /// its index, that value would be statuses[5], which lies inside the 16 flags every party
    /// constructor creates.
    /// </summary>
    public enum SubjectEconomicStatus { FINAL_CONSUMER = 5 }

    public abstract partial class SntPartyV1 : NotifyModel {
        /// <summary>
        /// Holds the fields shared by the four SNT parties. The class is abstract and declares no
        /// constructor, so each concrete party creates its own statuses array. Every setter here
        /// notifies under its own property name.
        /// </summary>
        private string _tin;
        /// <summary>
        /// String fields are stored as given. No trimming, length or format check happens here, so
        /// whatever is entered is what the document serializes.
        /// </summary>
        public string tin { get { return _tin; } set { _tin = value; OnPropertyChanged("tin"); } }
        private string _name;
        public string name { get { return _name; } set { _name = value; OnPropertyChanged("name"); } }
        private string _actualAddress;
        /// <summary>
        /// Addresses and codes are independent strings. Setting countryCode does not touch
        /// registerCountryCode, or the reverse, except in the isInternalToSet constructors.
        /// </summary>
        public string actualAddress { get { return _actualAddress; } set { _actualAddress = value; OnPropertyChanged("actualAddress"); } }
        private string _countryCode;
        public string countryCode { get { return _countryCode; } set { _countryCode = value; OnPropertyChanged("countryCode"); } }
        private string _registerCountryCode;
        public string registerCountryCode { get { return _registerCountryCode; } set { _registerCountryCode = value; OnPropertyChanged("registerCountryCode"); } }
        private string _branchTin;
        /// <summary>
        /// branchTin is kept separately from tin, and CopyTo carries both, so a converted party
        /// keeps its branch value.
        /// </summary>
        public string branchTin { get { return _branchTin; } set { _branchTin = value; OnPropertyChanged("branchTin"); } }
        /// <summary>
        /// The array notifies only when it is replaced as a whole. Checking a flag inside it raises
        /// PropertyChanged on that PartyStatus, not on the party.
        /// </summary>
        private PartyStatus[] _statuses;
        public PartyStatus[] statuses { get { return _statuses; } set { _statuses = value; OnPropertyChanged("statuses"); } }
    }

    public partial class SntSellerV1 : SntPartyV1 {
        /// <summary>
        /// Starts with sixteen flags, types 0 through 15, all unchecked, so code can index any of
        /// them without a null check.
        /// </summary>
        public SntSellerV1() { statuses = PartyStatus.NewList(16); }
        /// <summary>
        /// With true, both countryCode and registerCountryCode become "KZ" through their setters.
        /// With false, both stay null, exactly as the parameterless constructor leaves them.
        /// </summary>
        public SntSellerV1(bool isInternalToSet) : this() { if (isInternalToSet) countryCode = registerCountryCode = "KZ"; }
        /// <summary>
        /// Copies every party field into p and returns p itself for chaining. Statuses are cloned
        /// flag by flag, so the copy's flags can be checked without touching the source, and the
        /// array built by p's constructor is discarded. A null statuses makes Select throw
        /// ArgumentNullException.
        /// </summary>
        public T CopyTo<T>(T p) where T : SntPartyV1 { p.tin = tin; p.name = name; p.actualAddress = actualAddress; p.countryCode = countryCode; p.registerCountryCode = registerCountryCode; p.branchTin = branchTin; p.statuses = statuses.Select(s => s.Clone()).ToArray(); return p; }
        /// <summary>
        /// Clone and ToCustomer share CopyTo, so their results differ only in type. A seller
        /// becomes a customer with the same tin, name, addresses, codes and flag states.
        /// </summary>
        public SntSellerV1 Clone() { return CopyTo(new SntSellerV1()); }
        public SntCustomerV1 ToCustomer() { return CopyTo(new SntCustomerV1()); }
    }

    public partial class SntCustomerV1 : SntPartyV1 {
        /// <summary>
        /// Starts with the same sixteen flags as the seller. This keeps all four parties' status
        /// arrays the same length, which CopyTo preserves when it converts one party type into
        /// another.
        /// </summary>
        public SntCustomerV1() { statuses = PartyStatus.NewList(16); }
        /// <summary>
        /// Same country-code shortcut as the seller's. The parties do not share it through the
        /// abstract base, so a change must be made in each of the four classes.
        /// </summary>
        public SntCustomerV1(bool isInternalToSet) : this() { if (isInternalToSet) countryCode = registerCountryCode = "KZ"; }
        /// <summary>
        /// Identical copy logic to the seller's. Adding a field to SntPartyV1 means adding it to
        /// all four CopyTo methods, or conversions lose it without notice.
        /// </summary>
        public T CopyTo<T>(T p) where T : SntPartyV1 { p.tin = tin; p.name = name; p.actualAddress = actualAddress; p.countryCode = countryCode; p.registerCountryCode = registerCountryCode; p.branchTin = branchTin; p.statuses = statuses.Select(s => s.Clone()).ToArray(); return p; }
        public SntCustomerV1 Clone() { return CopyTo(new SntCustomerV1()); }
        /// <summary>
        /// Converts back to a seller, so seller → customer → seller round-trips every field
        /// SntPartyV1 declares, with fresh status flags at each step.
        /// </summary>
        public SntSellerV1 ToSeller() { return CopyTo(new SntSellerV1()); }
    }

    public partial class SntConsignorV1 : SntPartyV1 {
        /// <summary>
        /// Consignor and consignee form the second convertible pair, mirroring seller and customer.
        /// </summary>
        public SntConsignorV1() { statuses = PartyStatus.NewList(16); }
        public SntConsignorV1(bool isInternalToSet) : this() { if (isInternalToSet) countryCode = registerCountryCode = "KZ"; }
        /// <summary>
        /// As with the other parties, the copy ends with a new flag array of the source's length,
        /// which replaces the target's default sixteen.
        /// </summary>
        public T CopyTo<T>(T p) where T : SntPartyV1 { p.tin = tin; p.name = name; p.actualAddress = actualAddress; p.countryCode = countryCode; p.registerCountryCode = registerCountryCode; p.branchTin = branchTin; p.statuses = statuses.Select(s => s.Clone()).ToArray(); return p; }
        public SntConsignorV1 Clone() { return CopyTo(new SntConsignorV1()); }
        /// <summary>
        /// ToConsignee produces a consignee with the consignor's data. The source object stays
        /// unchanged and keeps its own flags.
        /// </summary>
        public SntConsigneeV1 ToConsignee() { return CopyTo(new SntConsigneeV1()); }
    }

    public partial class SntConsigneeV1 : SntPartyV1 {
        /// <summary>
        /// Starts with sixteen unchecked flags, like every other party type.
        /// </summary>
        public SntConsigneeV1() { statuses = PartyStatus.NewList(16); }
        public SntConsigneeV1(bool isInternalToSet) : this() { if (isInternalToSet) countryCode = registerCountryCode = "KZ"; }
        public T CopyTo<T>(T p) where T : SntPartyV1 { p.tin = tin; p.name = name; p.actualAddress = actualAddress; p.countryCode = countryCode; p.registerCountryCode = registerCountryCode; p.branchTin = branchTin; p.statuses = statuses.Select(s => s.Clone()).ToArray(); return p; }
        public SntConsigneeV1 Clone() { return CopyTo(new SntConsigneeV1()); }
        public SntConsignorV1 ToConsignor() { return CopyTo(new SntConsignorV1()); }
    }

    public partial class SntContractV1 : NotifyModel {
        private bool _isContract;
        /// <summary>
        /// isContract is false on a new contract. Setting it to false does not clear number or
        /// date, because the fields are independent.
        /// </summary>
        public bool isContract { get { return _isContract; } set { _isContract = value; OnPropertyChanged("isContract"); } }
        private string _number;
        /// <summary>
        /// number is text, so leading zeros and separators survive exactly as set.
        /// </summary>
        public string number { get { return _number; } set { _number = value; OnPropertyChanged("number"); } }
        private string _date;
        /// <summary>
        /// The date is kept as text. No parsing or formatting happens in this class, so the string
        /// is written out in whatever form it was set.
        /// </summary>
        public string date { get { return _date; } set { _date = value; OnPropertyChanged("date"); } }
        private string _deliveryCondition;
        /// <summary>
        /// Delivery condition and payment term are free text with no validation here.
        /// </summary>
        public string deliveryCondition { get { return _deliveryCondition; } set { _deliveryCondition = value; OnPropertyChanged("deliveryCondition"); } }
        private string _termOfContractPayment;
        public string termOfContractPayment { get { return _termOfContractPayment; } set { _termOfContractPayment = value; OnPropertyChanged("termOfContractPayment"); } }
    }

    /// <summary>A product set of the SNT: the products sent, the warehouse goods they come from, the total.</summary>
    public abstract class SntProductSetV1<T> : NotifyModel
    {
        /// <summary>
        /// Base of every product set; the type argument selects which product class the set holds.
        /// The closed subclasses below give each set a named, non-generic type for the document's
        /// properties.
        /// </summary>
        private double _totalPriceWithTax;
        /// <summary>
        /// A plain List auto-property: adding, removing or replacing products raises no
        /// notification from this class.
        /// </summary>
        public List<T> products { get; set; } = new List<T>();
        /// <summary>
        /// XmlIgnore keeps the warehouse goods out of the XML, so they exist only in memory.
        /// Because this is an ObservableCollection, additions and removals do notify bound views,
        /// unlike products.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public ObservableCollection<WhProduct> whProducts { get; set; } = new ObservableCollection<WhProduct>();
        /// <summary>
        /// The total is stored as set. Nothing in this class sums products into it, so it changes
        /// only when assigned.
        /// </summary>
        public double totalPriceWithTax { get { return _totalPriceWithTax; } set { _totalPriceWithTax = value; OnPropertyChanged("totalPriceWithTax"); } }
        /// <summary>
        /// operationCode is an auto-property, so assigning it raises no PropertyChanged, unlike
        /// totalPriceWithTax.
        /// </summary>
        public string operationCode { get; set; }
    }

    public partial class SntProductV1 : NotifyModel {
        /// <summary>
        /// One product line of the general product set. The name, code, quantity, price, tax and
        /// excise fields form the common core that every product class below repeats field by
        /// field.
        /// </summary>
        private string _productName;
        /// <summary>
        /// Every product property notifies under its own name. A line does not notify its product
        /// set, though, so the set's totalPriceWithTax does not follow edits here.
        /// </summary>
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        /// <summary>
        /// exciseRate, ndsRate and their amounts are stored side by side. No method here computes
        /// an amount from a rate, price and quantity, so the values stay as set.
        /// </summary>
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        /// <summary>
        /// Quantities and prices are doubles, so values such as 0.1 are binary approximations, and
        /// no rounding happens in this class.
        /// </summary>
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _price;
        /// <summary>
        /// price, priceWithoutTax and priceWithTax are three separate fields; setting one leaves
        /// the others as they were.
        /// </summary>
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        /// <summary>
        /// productId is a string, unlike the int productNumber, so it holds whatever text is
        /// assigned.
        /// </summary>
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        /// <summary>
        /// productNumber is an int that nothing in this class assigns, so it stays 0 until the code
        /// filling the set numbers the lines.
        /// </summary>
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private WhProduct _whProduct;
        /// <summary>
        /// The warehouse good behind this line; XmlIgnore on the property keeps it out of the
        /// serialized document.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        /// <summary>
        /// The extended balance is XmlIgnore too. It stays in memory, never reaches the XML, and is
        /// null on a document read back from XML.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Non-generic name for the general set. C# allows it beside SntProductSetV1&lt;T&gt; because
    /// the generic arity differs, and SntV1.productSet uses this closed type.
    /// </summary>
    public class SntProductSetV1 : SntProductSetV1<SntProductV1> { }

    public partial class SntEthanolProductV1 : NotifyModel {
        /// <summary>
        /// Ethanol line: the common core plus quantityInLiters, pinCode and spiritPercent. It is
        /// declared again in full because the product classes share no base beyond NotifyModel.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        /// <summary>
        /// quantityInLiters is separate from quantity. Nothing here derives one from the other, so
        /// each must be set on its own.
        /// </summary>
        private double _quantityInLiters;
        public double quantityInLiters { get { return _quantityInLiters; } set { _quantityInLiters = value; OnPropertyChanged("quantityInLiters"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        /// <summary>
        /// spiritPercent is a plain double with no range check, so any value is stored as given.
        /// </summary>
        private double _spiritPercent;
        public double spiritPercent { get { return _spiritPercent; } set { _spiritPercent = value; OnPropertyChanged("spiritPercent"); } }
        private WhProduct _whProduct;
        /// <summary>
        /// Same in-memory warehouse links as the general product, excluded from XML by XmlIgnore.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set of ethanol lines, held in SntAlcoholSetV1.ethanolProductSet.
    /// </summary>
    public class SntEthanolProductSetV1 : SntProductSetV1<SntEthanolProductV1> { }

    public partial class SntWineMaterialProductV1 : NotifyModel {
        /// <summary>
        /// Wine material line: the core plus quantityInLiters and pinCode, without spiritPercent.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _quantityInLiters;
        public double quantityInLiters { get { return _quantityInLiters; } set { _quantityInLiters = value; OnPropertyChanged("quantityInLiters"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        /// <summary>
        /// pinCode is a string, so leading zeros or letters are kept exactly as set.
        /// </summary>
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set of wine material lines for SntAlcoholSetV1.wineMaterialProductSet.
    /// </summary>
    public class SntWineMaterialProductSetV1 : SntProductSetV1<SntWineMaterialProductV1> { }

    public partial class SntAlcoholBeerProductV1 : NotifyModel {
        /// <summary>
        /// Beer line: the core plus containerCount, containerCapacity, containerCountInPack and
        /// productType. Unlike the other alcohol lines, it has no pinCode.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        /// <summary>
        /// containerCount is a double like quantity. Neither is computed from the other or from
        /// containerCountInPack in this class.
        /// </summary>
        private double _containerCount;
        public double containerCount { get { return _containerCount; } set { _containerCount = value; OnPropertyChanged("containerCount"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        /// <summary>
        /// containerCapacity and containerCountInPack are stored separately from containerCount,
        /// and the class keeps no rule tying them together.
        /// </summary>
        private double _containerCapacity;
        public double containerCapacity { get { return _containerCapacity; } set { _containerCapacity = value; OnPropertyChanged("containerCapacity"); } }
        private double _containerCountInPack;
        public double containerCountInPack { get { return _containerCountInPack; } set { _containerCountInPack = value; OnPropertyChanged("containerCountInPack"); } }
        /// <summary>
        /// productType is free text here; no enum limits its values.
        /// </summary>
        private string _productType;
        public string productType { get { return _productType; } set { _productType = value; OnPropertyChanged("productType"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set of beer lines for SntAlcoholSetV1.alcoholBeerProductSet.
    /// </summary>
    public class SntAlcoholBeerProductSetV1 : SntProductSetV1<SntAlcoholBeerProductV1> { }

    public partial class SntAlcoholExceptBeerProductV1 : NotifyModel {
        /// <summary>
        /// Alcohol other than beer: the core plus containerCount, pinCode, containerCapacity,
        /// productionType and spiritPercent.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _containerCount;
        public double containerCount { get { return _containerCount; } set { _containerCount = value; OnPropertyChanged("containerCount"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        private double _containerCapacity;
        public double containerCapacity { get { return _containerCapacity; } set { _containerCapacity = value; OnPropertyChanged("containerCapacity"); } }
        /// <summary>
        /// productionType here and productType on the beer line produce different XML element
        /// names, since XmlSerializer uses each property name as written.
        /// </summary>
        private string _productionType;
        public string productionType { get { return _productionType; } set { _productionType = value; OnPropertyChanged("productionType"); } }
        private double _spiritPercent;
        public double spiritPercent { get { return _spiritPercent; } set { _spiritPercent = value; OnPropertyChanged("spiritPercent"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set for SntAlcoholSetV1.alcoholExceptBeerProductSet.
    /// </summary>
    public class SntAlcoholExceptBeerProductSetV1 : SntProductSetV1<SntAlcoholExceptBeerProductV1> { }

    public partial class SntOilProductV1 : NotifyModel {
        /// <summary>
        /// Oil line: the core plus pinCode only.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set behind SntV1.oilSet.
    /// </summary>
    public class SntOilProductSetV1 : SntProductSetV1<SntOilProductV1> { }

    public partial class SntBiofuelProductV1 : NotifyModel {
        /// <summary>
        /// Biofuel line: exactly the common core with no extra fields. It has the same shape as
        /// SntProductV1, yet it is a separate type and serializes under its own set.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set behind SntV1.biofuelSet.
    /// </summary>
    public class SntBiofuelProductSetV1 : SntProductSetV1<SntBiofuelProductV1> { }

    public partial class SntTobaccoProductV1 : NotifyModel {
        /// <summary>
        /// Tobacco line: the core plus numberOfPacks, pinCode and quantityInPack.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        /// <summary>
        /// numberOfPacks is a double, and nothing here multiplies it by quantityInPack or checks it
        /// against quantity.
        /// </summary>
        private double _numberOfPacks;
        public double numberOfPacks { get { return _numberOfPacks; } set { _numberOfPacks = value; OnPropertyChanged("numberOfPacks"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        /// <summary>
        /// quantityInPack is a double, so fractional pack contents are stored as set.
        /// </summary>
        private double _quantityInPack;
        public double quantityInPack { get { return _quantityInPack; } set { _quantityInPack = value; OnPropertyChanged("quantityInPack"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set behind SntV1.tobaccoSet.
    /// </summary>
    public class SntTobaccoProductSetV1 : SntProductSetV1<SntTobaccoProductV1> { }

    public partial class SntOtherProductWithDigitalMarkV1 : NotifyModel {
        /// <summary>
        /// Line for other goods: the core plus packageQuantity.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        /// <summary>
        /// packageQuantity is separate from quantity, and neither is derived from the other here.
        /// </summary>
        private double _packageQuantity;
        public double packageQuantity { get { return _packageQuantity; } set { _packageQuantity = value; OnPropertyChanged("packageQuantity"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private WhProduct _whProduct;
        /// <summary>
        /// whProduct and balance on this line are XmlIgnore, as on every other product class, so
        /// both are null after the document is read from XML.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set behind SntV1.otherProductWithDigitalMarkSet.
    /// </summary>
    public class SntOtherProductWithDigitalMarkSetV1 : SntProductSetV1<SntOtherProductWithDigitalMarkV1> { }

    public partial class SntExportControlProductV1 : NotifyModel {
        /// <summary>
        /// Export control line: the common core only, with the same fields as the biofuel line.
        /// </summary>
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _price;
        public double price { get { return _price; } set { _price = value; OnPropertyChanged("price"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private int _productNumber;
        public int productNumber { get { return _productNumber; } set { _productNumber = value; OnPropertyChanged("productNumber"); } }
        private string _measureUnitCode;
        public string measureUnitCode { get { return _measureUnitCode; } set { _measureUnitCode = value; OnPropertyChanged("measureUnitCode"); } }
        private WhProduct _whProduct;
        [System.Xml.Serialization.XmlIgnore]
        public WhProduct whProduct { get { return _whProduct; } set { _whProduct = value; OnPropertyChanged("whProduct"); } }
        private Operations.BalanceExtended _balance;
        /// <summary>
        /// As on every product class, the balance is XmlIgnore, so it is absent after the document
        /// is read back from XML.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Operations.BalanceExtended balance { get { return _balance; } set { _balance = value; OnPropertyChanged("balance"); } }
    }

    /// <summary>
    /// Closed set behind SntV1.exportControlProductSet.
    /// </summary>
    public class SntExportControlProductSetV1 : SntProductSetV1<SntExportControlProductV1> { }

    public partial class SntAlcoholSetV1 : NotifyModel {
        /// <summary>
        /// The four alcohol sets each start as an empty set, so code can reach their products
        /// without null checks. Replacing a set raises PropertyChanged for that set's name here,
        /// while edits inside it notify only on the set.
        /// </summary>
        private SntEthanolProductSetV1 _ethanolProductSet = new SntEthanolProductSetV1();
        /// <summary>
        /// The setter replaces the whole set. The old set's whProducts go with it, since they live
        /// only inside the set object.
        /// </summary>
        public SntEthanolProductSetV1 ethanolProductSet { get { return _ethanolProductSet; } set { _ethanolProductSet = value; OnPropertyChanged("ethanolProductSet"); } }
        private SntWineMaterialProductSetV1 _wineMaterialProductSet = new SntWineMaterialProductSetV1();
        public SntWineMaterialProductSetV1 wineMaterialProductSet { get { return _wineMaterialProductSet; } set { _wineMaterialProductSet = value; OnPropertyChanged("wineMaterialProductSet"); } }
        private SntAlcoholBeerProductSetV1 _alcoholBeerProductSet = new SntAlcoholBeerProductSetV1();
        public SntAlcoholBeerProductSetV1 alcoholBeerProductSet { get { return _alcoholBeerProductSet; } set { _alcoholBeerProductSet = value; OnPropertyChanged("alcoholBeerProductSet"); } }
        private SntAlcoholExceptBeerProductSetV1 _alcoholExceptBeerProductSet = new SntAlcoholExceptBeerProductSetV1();
        public SntAlcoholExceptBeerProductSetV1 alcoholExceptBeerProductSet { get { return _alcoholExceptBeerProductSet; } set { _alcoholExceptBeerProductSet = value; OnPropertyChanged("alcoholExceptBeerProductSet"); } }
    }

    [System.Xml.Serialization.XmlRoot("snt", Namespace = "v1.snt")]
    public partial class SntV1 : NotifyModel {
        /// <summary>
        /// XmlRoot makes this class serialize as the root element snt in namespace v1.snt. The
        /// document date is kept as a string and written out unchanged.
        /// </summary>
        private string _date;
        public string date { get { return _date; } set { _date = value; OnPropertyChanged("date"); } }
        private string _shippingDate;
        /// <summary>
        /// shippingDate is separate from date; no rule here compares them or requires one before
        /// the other.
        /// </summary>
        public string shippingDate { get { return _shippingDate; } set { _shippingDate = value; OnPropertyChanged("shippingDate"); } }
        private string _number;
        /// <summary>
        /// number is a string and is not generated here, so a new document has it null.
        /// </summary>
        public string number { get { return _number; } set { _number = value; OnPropertyChanged("number"); } }
        private string _currencyCode;
        public string currencyCode { get { return _currencyCode; } set { _currencyCode = value; OnPropertyChanged("currencyCode"); } }
        /// <summary>
        /// currencyRate defaults to 0 and is not derived from currencyCode in this class.
        /// </summary>
        private double _currencyRate;
        public double currencyRate { get { return _currencyRate; } set { _currencyRate = value; OnPropertyChanged("currencyRate"); } }
        /// <summary>
        /// A new document starts as PRIMARY_SNT, and relatedRegistrationNumber stays null until
        /// set.
        /// </summary>
        private SntType _sntType = SntType.PRIMARY_SNT;
        /// <summary>
        /// sntType is an enum, so XmlSerializer writes its member name rather than its number.
        /// </summary>
        public SntType sntType { get { return _sntType; } set { _sntType = value; OnPropertyChanged("sntType"); } }
        private string _relatedRegistrationNumber;
        public string relatedRegistrationNumber { get { return _relatedRegistrationNumber; } set { _relatedRegistrationNumber = value; OnPropertyChanged("relatedRegistrationNumber"); } }
        /// <summary>
        /// All four parties start as fresh objects created through the parameterless constructors.
        /// Each has sixteen flags and null codes, so none carries the KZ country codes until set.
        /// </summary>
        private SntSellerV1 _seller = new SntSellerV1();
        /// <summary>
        /// Replacing the seller notifies under seller. Edits to the seller's own fields notify only
        /// on that party object, so a listener on SntV1 alone does not see them.
        /// </summary>
        public SntSellerV1 seller { get { return _seller; } set { _seller = value; OnPropertyChanged("seller"); } }
        private SntCustomerV1 _customer = new SntCustomerV1();
        public SntCustomerV1 customer { get { return _customer; } set { _customer = value; OnPropertyChanged("customer"); } }
        private SntConsignorV1 _consignor = new SntConsignorV1();
        public SntConsignorV1 consignor { get { return _consignor; } set { _consignor = value; OnPropertyChanged("consignor"); } }
        private SntConsigneeV1 _consignee = new SntConsigneeV1();
        public SntConsigneeV1 consignee { get { return _consignee; } set { _consignee = value; OnPropertyChanged("consignee"); } }
        /// <summary>
        /// The contract starts empty, with isContract false.
        /// </summary>
        private SntContractV1 _contract = new SntContractV1();
        public SntContractV1 contract { get { return _contract; } set { _contract = value; OnPropertyChanged("contract"); } }
        /// <summary>
        /// Every product set is created up front: one general set, the alcohol group and five other
        /// kinds. A new document therefore has all sets present and each one empty.
        /// </summary>
        private SntProductSetV1 _productSet = new SntProductSetV1();
        public SntProductSetV1 productSet { get { return _productSet; } set { _productSet = value; OnPropertyChanged("productSet"); } }
        private SntAlcoholSetV1 _alcoholSet = new SntAlcoholSetV1();
        /// <summary>
        /// alcoholSet groups four sets under one object, so its products sit one level deeper than
        /// those of oilSet or tobaccoSet.
        /// </summary>
        public SntAlcoholSetV1 alcoholSet { get { return _alcoholSet; } set { _alcoholSet = value; OnPropertyChanged("alcoholSet"); } }
        private SntOilProductSetV1 _oilSet = new SntOilProductSetV1();
        public SntOilProductSetV1 oilSet { get { return _oilSet; } set { _oilSet = value; OnPropertyChanged("oilSet"); } }
        private SntBiofuelProductSetV1 _biofuelSet = new SntBiofuelProductSetV1();
        public SntBiofuelProductSetV1 biofuelSet { get { return _biofuelSet; } set { _biofuelSet = value; OnPropertyChanged("biofuelSet"); } }
        private SntTobaccoProductSetV1 _tobaccoSet = new SntTobaccoProductSetV1();
        public SntTobaccoProductSetV1 tobaccoSet { get { return _tobaccoSet; } set { _tobaccoSet = value; OnPropertyChanged("tobaccoSet"); } }
        private SntOtherProductWithDigitalMarkSetV1 _otherProductWithDigitalMarkSet = new SntOtherProductWithDigitalMarkSetV1();
        public SntOtherProductWithDigitalMarkSetV1 otherProductWithDigitalMarkSet { get { return _otherProductWithDigitalMarkSet; } set { _otherProductWithDigitalMarkSet = value; OnPropertyChanged("otherProductWithDigitalMarkSet"); } }
        /// <summary>
        /// The whProducts of each set are XmlIgnore, so only the products lists, totals and
        /// operation codes of these sets reach the XML.
        /// </summary>
        private SntExportControlProductSetV1 _exportControlProductSet = new SntExportControlProductSetV1();
        /// <summary>
        /// Like the others, the last set is replaced only as a whole through its setter, which
        /// raises exportControlProductSet.
        /// </summary>
        public SntExportControlProductSetV1 exportControlProductSet { get { return _exportControlProductSet; } set { _exportControlProductSet = value; OnPropertyChanged("exportControlProductSet"); } }
    }
}
