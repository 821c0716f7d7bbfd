// The ESF (e-invoice) document v2 as the invoice service sends it in invoiceBody, the UForm document, and the warehouse good a document line is built from.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.TaxpayerStoreWebService;

namespace InvoiceKazakhstan.Models
{
    public partial class SellerV2 : NotifyModel {
        private string _tin;
        /// <summary>
        /// With no XmlElement attributes, XmlSerializer names each element after its property, so
        /// these lower-case names are the element names in the XML. Every setter here and in the
        /// classes below stores the value and calls OnPropertyChanged with its own name.
        /// </summary>
        public string tin { get { return _tin; } set { _tin = value; OnPropertyChanged("tin"); } }
        private string _name;
        public string name { get { return _name; } set { _name = value; OnPropertyChanged("name"); } }
        private string _address;
        public string address { get { return _address; } set { _address = value; OnPropertyChanged("address"); } }
        private string _certificateNum;
        public string certificateNum { get { return _certificateNum; } set { _certificateNum = value; OnPropertyChanged("certificateNum"); } }
        private string _certificateSeries;
        public string certificateSeries { get { return _certificateSeries; } set { _certificateSeries = value; OnPropertyChanged("certificateSeries"); } }
        private PartyStatus[] _statuses = PartyStatus.NewList(9);
        public PartyStatus[] statuses { get { return _statuses; } set { _statuses = value; OnPropertyChanged("statuses"); } }
    }

    public partial class CustomerV2 : NotifyModel {
        private string _tin;
        public string tin { get { return _tin; } set { _tin = value; OnPropertyChanged("tin"); } }
        private string _name;
        public string name { get { return _name; } set { _name = value; OnPropertyChanged("name"); } }
        private string _address;
        public string address { get { return _address; } set { _address = value; OnPropertyChanged("address"); } }
        private string _countryCode;
        public string countryCode { get { return _countryCode; } set { _countryCode = value; OnPropertyChanged("countryCode"); } }
        private PartyStatus[] _statuses = PartyStatus.NewList(10);
        public PartyStatus[] statuses { get { return _statuses; } set { _statuses = value; OnPropertyChanged("statuses"); } }
    }

    public partial class DeliveryTermV2 : NotifyModel {
        private bool _hasContract;
        public bool hasContract { get { return _hasContract; } set { _hasContract = value; OnPropertyChanged("hasContract"); } }
        private string _contractNum;
        public string contractNum { get { return _contractNum; } set { _contractNum = value; OnPropertyChanged("contractNum"); } }
        private string _contractDate;
        /// <summary>
        /// Setting the text also raises contractDateTime, so a date field bound to it refreshes.
        /// </summary>
        public string contractDate { get { return _contractDate; } set { _contractDate = value; OnPropertyChanged("contractDate"); OnPropertyChanged("contractDateTime"); } }
        /// <summary>The contract date as a date (the editor's date field); the document keeps it as dd.MM.yyyy text.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public DateTime? contractDateTime { get { return ToDate(contractDate); } set { contractDate = value?.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture); } }
        private string _term;
        public string term { get { return _term; } set { _term = value; OnPropertyChanged("term"); } }
        private string _transportTypeCode;
        public string transportTypeCode { get { return _transportTypeCode; } set { _transportTypeCode = value; OnPropertyChanged("transportTypeCode"); } }
        private string _warrant;
        public string warrant { get { return _warrant; } set { _warrant = value; OnPropertyChanged("warrant"); } }
        private string _warrantDate;
        /// <summary>
        /// Like contractDate, the warrant text also raises warrantDateTime. Setting warrantDateTime
        /// goes through this setter, so a null date clears the text and both notifications fire.
        /// </summary>
        public string warrantDate { get { return _warrantDate; } set { _warrantDate = value; OnPropertyChanged("warrantDate"); OnPropertyChanged("warrantDateTime"); } }
        /// <summary>The warrant date as a date (the editor's date field); the document keeps it as dd.MM.yyyy text.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public DateTime? warrantDateTime { get { return ToDate(warrantDate); } set { warrantDate = value?.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture); } }
        private string _destination;
        public string destination { get { return _destination; } set { _destination = value; OnPropertyChanged("destination"); } }
        private string _deliveryConditionCode;
        public string deliveryConditionCode { get { return _deliveryConditionCode; } set { _deliveryConditionCode = value; OnPropertyChanged("deliveryConditionCode"); } }
        /// <summary>
        /// Both date properties read through this parser. Text that is null, empty or in another
        /// shape, such as yyyy-MM-dd, gives null, so the editor shows no date.
        /// </summary>
        private static DateTime? ToDate(string text)
        {
            DateTime date;
            return DateTime.TryParseExact(text, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out date) ? date : (DateTime?)null;
        }
    }

    public partial class RelatedInvoice : NotifyModel {
        /// <summary>
        /// The related invoice's date is kept as text, and nothing here parses it.
        /// </summary>
        private string _registrationNumber;
        public string registrationNumber { get { return _registrationNumber; } set { _registrationNumber = value; OnPropertyChanged("registrationNumber"); } }
        private string _num;
        public string num { get { return _num; } set { _num = value; OnPropertyChanged("num"); } }
        private string _date;
        public string date { get { return _date; } set { _date = value; OnPropertyChanged("date"); } }
    }

    public partial class ProductV2 : NotifyModel {
        private string _description;
        public string description { get { return _description; } set { _description = value; OnPropertyChanged("description"); } }
        private string _unitCode;
        public string unitCode { get { return _unitCode; } set { _unitCode = value; OnPropertyChanged("unitCode"); } }
        private string _unitNomenclature;
        public string unitNomenclature { get { return _unitNomenclature; } set { _unitNomenclature = value; OnPropertyChanged("unitNomenclature"); } }
        /// <summary>
        /// The quantity is text here, as the document carries it, while WhProduct keeps its
        /// quantity as a double.
        /// </summary>
        private string _quantity;
        public string quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double? _unitPrice;
        public double? unitPrice { get { return _unitPrice; } set { _unitPrice = value; OnPropertyChanged("unitPrice"); } }
        /// <summary>
        /// XmlSerializer calls ShouldSerialize followed by the property name, so a null unitPrice
        /// is left out of the XML.
        /// </summary>
        public bool ShouldSerializeunitPrice() { return unitPrice.HasValue; }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private double _turnoverSize;
        public double turnoverSize { get { return _turnoverSize; } set { _turnoverSize = value; OnPropertyChanged("turnoverSize"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private string _tnvedName;
        public string tnvedName { get { return _tnvedName; } set { _tnvedName = value; OnPropertyChanged("tnvedName"); } }
        private string _kpvedCode;
        public string kpvedCode { get { return _kpvedCode; } set { _kpvedCode = value; OnPropertyChanged("kpvedCode"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private string _productDeclaration;
        public string productDeclaration { get { return _productDeclaration; } set { _productDeclaration = value; OnPropertyChanged("productDeclaration"); } }
        private string _productNumberInDeclaration;
        public string productNumberInDeclaration { get { return _productNumberInDeclaration; } set { _productNumberInDeclaration = value; OnPropertyChanged("productNumberInDeclaration"); } }
        private string _productNumberInSnt;
        public string productNumberInSnt { get { return _productNumberInSnt; } set { _productNumberInSnt = value; OnPropertyChanged("productNumberInSnt"); } }
        private string _catalogTruId;
        public string catalogTruId { get { return _catalogTruId; } set { _catalogTruId = value; OnPropertyChanged("catalogTruId"); } }
        private string _additional;
        public string additional { get { return _additional; } set { _additional = value; OnPropertyChanged("additional"); } }
        private int _GoodId;
        [System.Xml.Serialization.XmlIgnore]
        private double _priceOut;
        /// <summary>The selling price of the warehouse good the line is matched to.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public double priceOut { get { return _priceOut; } set { _priceOut = value; OnPropertyChanged("priceOut"); } }
        public int GoodId { get { return _GoodId; } set { _GoodId = value; OnPropertyChanged("GoodId"); } }
        /// <summary>
        /// ContainerCapacity and IsContained are XmlIgnore, like priceOut, so they exist only in
        /// the program and are not written into the document.
        /// </summary>
        private double _ContainerCapacity;
        [System.Xml.Serialization.XmlIgnore]
        public double ContainerCapacity { get { return _ContainerCapacity; } set { _ContainerCapacity = value; OnPropertyChanged("ContainerCapacity"); } }
        private bool _IsContained;
        [System.Xml.Serialization.XmlIgnore]
        public bool IsContained { get { return _IsContained; } set { _IsContained = value; OnPropertyChanged("IsContained"); } }
        /// <summary>
        /// This is a shallow copy, but ProductV2's own fields are strings and numbers, so changing
        /// the copy's properties leaves the original as it was.
        /// </summary>
        public ProductV2 Clone() { return (ProductV2)MemberwiseClone(); }
        /// <summary>Takes every value of the other product (the details window's edited copy).</summary>
        public void CopyValues(ProductV2 p)
        {
            // Every public writable property is copied, including priceOut, GoodId,
            // ContainerCapacity and IsContained, and each assignment runs the setter's
            // OnPropertyChanged call. Used with Clone: the window edits a clone, and this call
            // puts the result back into the original.
            foreach (var prop in typeof(ProductV2).GetProperties().Where(pr => pr.CanWrite))
                prop.SetValue(this, prop.GetValue(p));
        }
    }

    public partial class ProductSetV2 : NotifyModel {
        private string _currencyCode;
        public string currencyCode { get { return _currencyCode; } set { _currencyCode = value; OnPropertyChanged("currencyCode"); } }
        private float? _currencyRate;
        public float? currencyRate { get { return _currencyRate; } set { _currencyRate = value; OnPropertyChanged("currencyRate"); } }
        private double _totalExciseAmount;
        public double totalExciseAmount { get { return _totalExciseAmount; } set { _totalExciseAmount = value; OnPropertyChanged("totalExciseAmount"); } }
        private double _totalNdsAmount;
        public double totalNdsAmount { get { return _totalNdsAmount; } set { _totalNdsAmount = value; OnPropertyChanged("totalNdsAmount"); } }
        private double _totalPriceWithoutTax;
        public double totalPriceWithoutTax { get { return _totalPriceWithoutTax; } set { _totalPriceWithoutTax = value; OnPropertyChanged("totalPriceWithoutTax"); } }
        private double _totalPriceWithTax;
        public double totalPriceWithTax { get { return _totalPriceWithTax; } set { _totalPriceWithTax = value; OnPropertyChanged("totalPriceWithTax"); } }
        private double _totalTurnoverSize;
        public double totalTurnoverSize { get { return _totalTurnoverSize; } set { _totalTurnoverSize = value; OnPropertyChanged("totalTurnoverSize"); } }
        /// <summary>
        /// Both collections start empty and non-null. The products are serialized into the
        /// document, while whProducts, marked XmlIgnore, hold the warehouse goods and never leave
        /// the program.
        /// </summary>
        private ObservableCollection<ProductV2> _products = new ObservableCollection<ProductV2>();
        public ObservableCollection<ProductV2> products { get { return _products; } set { _products = value; OnPropertyChanged("products"); } }
        private ObservableCollection<WhProduct> _whProducts = new ObservableCollection<WhProduct>();
        [System.Xml.Serialization.XmlIgnore]
        public ObservableCollection<WhProduct> whProducts { get { return _whProducts; } set { _whProducts = value; OnPropertyChanged("whProducts"); } }
        /// <summary>
        /// This is only a flag for the view; XmlIgnore keeps it out of the document.
        /// </summary>
        private bool _IsUnitPriceVisible;
        /// <summary>The editor shows the lines with their unit prices (fixed and additional invoices).</summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool IsUnitPriceVisible { get { return _IsUnitPriceVisible; } set { _IsUnitPriceVisible = value; OnPropertyChanged("IsUnitPriceVisible"); } }
        /// <summary>The totals of the products sent, summed from the warehouse goods they come from.</summary>
        public void RecalcWhAmounts()
        {
            // Only goods that are contained and not ignored count, and an empty selection sets
            // every total to 0.
            var sent = whProducts.Where(p => p.IsContained && !p.IsIgnored).ToList();
            // Each total is rounded once, after summing, not line by line. Example: 10.004 and
            // 20.004 sum to 30.008 and round to 30.01, whereas rounding each first gives 30.00.
            // Math.Round without a mode rounds exact halves to the even digit.
            totalPriceWithoutTax = Math.Round(sent.Sum(p => p.priceWithoutTax), 2);
            totalExciseAmount = Math.Round(sent.Sum(p => p.exciseAmount), 2);
            // Turnover adds each good's price without tax and its excise before rounding, so it
            // can differ by a cent from totalPriceWithoutTax plus totalExciseAmount.
            totalTurnoverSize = Math.Round(sent.Sum(p => p.priceWithoutTax + p.exciseAmount), 2);
            totalNdsAmount = Math.Round(sent.Sum(p => p.ndsAmount), 2);
            // These totals come from the WhProduct values; the amounts on the products lines are
            // not read.
            totalPriceWithTax = Math.Round(sent.Sum(p => p.priceWithTax), 2);
        }
    }

    [System.Xml.Serialization.XmlRoot("invoice", Namespace = "v2.esf")]
    public partial class InvoiceV2 : NotifyModel {
        /// <summary>
        /// num, date and turnoverDate are plain text as the document carries them, and nothing here
        /// parses them.
        /// </summary>
        private string _num;
        public string num { get { return _num; } set { _num = value; OnPropertyChanged("num"); } }
        private string _date;
        public string date { get { return _date; } set { _date = value; OnPropertyChanged("date"); } }
        private string _turnoverDate;
        public string turnoverDate { get { return _turnoverDate; } set { _turnoverDate = value; OnPropertyChanged("turnoverDate"); } }
        /// <summary>
        /// A new invoice starts as an ordinary invoice.
        /// </summary>
        private InvoiceType _invoiceType = InvoiceType.ORDINARY_INVOICE;
        public InvoiceType invoiceType { get { return _invoiceType; } set { _invoiceType = value; OnPropertyChanged("invoiceType"); } }
        /// <summary>
        /// relatedInvoice starts null, unlike the parties and the product set below.
        /// </summary>
        private RelatedInvoice _relatedInvoice;
        public RelatedInvoice relatedInvoice { get { return _relatedInvoice; } set { _relatedInvoice = value; OnPropertyChanged("relatedInvoice"); } }
        /// <summary>
        /// Sellers and customers each start as one empty party, and consignee, consignor,
        /// deliveryTerm and productSet start non-null, so an editor can bind to the nested fields
        /// of a new invoice at once.
        /// </summary>
        private SellerV2[] _sellers = { new SellerV2() };
        public SellerV2[] sellers { get { return _sellers; } set { _sellers = value; OnPropertyChanged("sellers"); } }
        private CustomerV2[] _customers = { new CustomerV2() };
        public CustomerV2[] customers { get { return _customers; } set { _customers = value; OnPropertyChanged("customers"); } }
        private ConsigneeV2 _consignee = new ConsigneeV2();
        public ConsigneeV2 consignee { get { return _consignee; } set { _consignee = value; OnPropertyChanged("consignee"); } }
        private Consignor _consignor = new Consignor();
        public Consignor consignor { get { return _consignor; } set { _consignor = value; OnPropertyChanged("consignor"); } }
        private DeliveryTermV2 _deliveryTerm = new DeliveryTermV2();
        public DeliveryTermV2 deliveryTerm { get { return _deliveryTerm; } set { _deliveryTerm = value; OnPropertyChanged("deliveryTerm"); } }
        private string _deliveryDocNum;
        public string deliveryDocNum { get { return _deliveryDocNum; } set { _deliveryDocNum = value; OnPropertyChanged("deliveryDocNum"); } }
        private string _deliveryDocDate;
        public string deliveryDocDate { get { return _deliveryDocDate; } set { _deliveryDocDate = value; OnPropertyChanged("deliveryDocDate"); } }
        /// <summary>
        /// These three DateTime? values are stored apart from the deliveryDocDate text, and nothing
        /// here converts one into the other.
        /// </summary>
        private DateTime? _deliveryDocDateTime;
        public DateTime? deliveryDocDateTime { get { return _deliveryDocDateTime; } set { _deliveryDocDateTime = value; OnPropertyChanged("deliveryDocDateTime"); } }
        private DateTime? _sellerAgentDocDateTime;
        public DateTime? sellerAgentDocDateTime { get { return _sellerAgentDocDateTime; } set { _sellerAgentDocDateTime = value; OnPropertyChanged("sellerAgentDocDateTime"); } }
        private DateTime? _customerAgentDocDateTime;
        public DateTime? customerAgentDocDateTime { get { return _customerAgentDocDateTime; } set { _customerAgentDocDateTime = value; OnPropertyChanged("customerAgentDocDateTime"); } }
        /// <summary>
        /// The three computed properties below read productSet.whProducts on every call, and
        /// nothing in this class announces their change. All is true on an empty selection, so
        /// IsSendableSets also requires a count above 0. Example: goods A (contained, correct), B
        /// (contained, ignored, incorrect) and C (not contained) give a count of 1, IsValidSets
        /// true and IsSendableSets true.
        /// </summary>
        private ProductSetV2 _productSet = new ProductSetV2();
        public ProductSetV2 productSet { get { return _productSet; } set { _productSet = value; OnPropertyChanged("productSet"); } }
        /// <summary>How many warehouse goods go into the invoice.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public int totalProductsCount { get { return productSet.whProducts.Count(p => p.IsContained && !p.IsIgnored); } }
        /// <summary>Every good that goes into the invoice has its required data.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool IsValidSets { get { return productSet.whProducts.Where(p => p.IsContained && !p.IsIgnored).All(p => p.IsCorrectVS); } }
        /// <summary>There is something to send, and all of it is valid.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public bool IsSendableSets { get { return totalProductsCount > 0 && IsValidSets; } }
    }

    [System.Xml.Serialization.XmlRoot("uForm", Namespace = "namespace.vstore")]
    public partial class UFormV1 : NotifyModel {
        /// <summary>
        /// The uForm root and its namespace name the element this type serializes to.
        /// </summary>
        private string _number;
        public string number { get { return _number; } set { _number = value; OnPropertyChanged("number"); } }
        private string _date;
        public string date { get { return _date; } set { _date = value; OnPropertyChanged("date"); } }
        /// <summary>
        /// An unset type is BALANCE, the enum's first member and therefore its zero value.
        /// </summary>
        private euFormType _type;
        public euFormType type { get { return _type; } set { _type = value; OnPropertyChanged("type"); } }
        private string _senderTin;
        public string senderTin { get { return _senderTin; } set { _senderTin = value; OnPropertyChanged("senderTin"); } }
        private string _recipientTin;
        public string recipientTin { get { return _recipientTin; } set { _recipientTin = value; OnPropertyChanged("recipientTin"); } }
        private uFormWriteOffType _writeOffReason;
        public uFormWriteOffType writeOffReason { get { return _writeOffReason; } set { _writeOffReason = value; OnPropertyChanged("writeOffReason"); } }
    }


    public partial class WhProduct : NotifyModel {
        private SntProductCategory _Category;
        public SntProductCategory Category { get { return _Category; } set { _Category = value; OnPropertyChanged("Category"); } }
        /// <summary>
        /// IsIgnored and IsContained decide whether the good counts: the totals, count and validity
        /// in ProductSetV2 and InvoiceV2 take only goods with IsContained true and IsIgnored false.
        /// </summary>
        private bool _IsIgnored;
        public bool IsIgnored { get { return _IsIgnored; } set { _IsIgnored = value; OnPropertyChanged("IsIgnored"); } }
        private bool _IsVS;
        public bool IsVS { get { return _IsVS; } set { _IsVS = value; OnPropertyChanged("IsVS"); } }
        private bool _IsContained;
        public bool IsContained { get { return _IsContained; } set { _IsContained = value; OnPropertyChanged("IsContained"); } }
        /// <summary>
        /// The value is stored, not computed, so it is only as current as the last
        /// CheckIsFullRequiredData call; IsValidSets reads it.
        /// </summary>
        private bool _IsCorrectVS;
        public bool IsCorrectVS { get { return _IsCorrectVS; } set { _IsCorrectVS = value; OnPropertyChanged("IsCorrectVS"); } }
        private string _productName;
        public string productName { get { return _productName; } set { _productName = value; OnPropertyChanged("productName"); } }
        private string _whProductName;
        public string whProductName { get { return _whProductName; } set { _whProductName = value; OnPropertyChanged("whProductName"); } }
        private int _goodId;
        public int goodId { get { return _goodId; } set { _goodId = value; OnPropertyChanged("goodId"); } }
        /// <summary>
        /// This double is compared with the sum of the balances' TmpQuantity values in
        /// CheckProductsCount.
        /// </summary>
        private double _quantity;
        public double quantity { get { return _quantity; } set { _quantity = value; OnPropertyChanged("quantity"); } }
        private double _quantityInLiters;
        public double quantityInLiters { get { return _quantityInLiters; } set { _quantityInLiters = value; OnPropertyChanged("quantityInLiters"); } }
        private double _containerCount;
        public double containerCount { get { return _containerCount; } set { _containerCount = value; OnPropertyChanged("containerCount"); } }
        private double _numberOfPacks;
        public double numberOfPacks { get { return _numberOfPacks; } set { _numberOfPacks = value; OnPropertyChanged("numberOfPacks"); } }
        private double _packageQuantity;
        public double packageQuantity { get { return _packageQuantity; } set { _packageQuantity = value; OnPropertyChanged("packageQuantity"); } }
        private double _priceIn;
        public double priceIn { get { return _priceIn; } set { _priceIn = value; OnPropertyChanged("priceIn"); } }
        private double _priceOut;
        public double priceOut { get { return _priceOut; } set { _priceOut = value; OnPropertyChanged("priceOut"); } }
        private double _priceWithTax;
        public double priceWithTax { get { return _priceWithTax; } set { _priceWithTax = value; OnPropertyChanged("priceWithTax"); } }
        private double _priceWithoutTax;
        public double priceWithoutTax { get { return _priceWithoutTax; } set { _priceWithoutTax = value; OnPropertyChanged("priceWithoutTax"); } }
        private double _ndsRate;
        public double ndsRate { get { return _ndsRate; } set { _ndsRate = value; OnPropertyChanged("ndsRate"); } }
        private double _ndsAmount;
        public double ndsAmount { get { return _ndsAmount; } set { _ndsAmount = value; OnPropertyChanged("ndsAmount"); } }
        private double _exciseRate;
        public double exciseRate { get { return _exciseRate; } set { _exciseRate = value; OnPropertyChanged("exciseRate"); } }
        private double _exciseAmount;
        public double exciseAmount { get { return _exciseAmount; } set { _exciseAmount = value; OnPropertyChanged("exciseAmount"); } }
        private string _measureCode;
        public string measureCode { get { return _measureCode; } set { _measureCode = value; OnPropertyChanged("measureCode"); } }
        private int _truOriginCode;
        public int truOriginCode { get { return _truOriginCode; } set { _truOriginCode = value; OnPropertyChanged("truOriginCode"); } }
        private string _productionType;
        public string productionType { get { return _productionType; } set { _productionType = value; OnPropertyChanged("productionType"); } }
        private double _containerCapacity;
        public double containerCapacity { get { return _containerCapacity; } set { _containerCapacity = value; OnPropertyChanged("containerCapacity"); } }
        private string _tnvedCode;
        public string tnvedCode { get { return _tnvedCode; } set { _tnvedCode = value; OnPropertyChanged("tnvedCode"); } }
        private string _kpvedCode;
        public string kpvedCode { get { return _kpvedCode; } set { _kpvedCode = value; OnPropertyChanged("kpvedCode"); } }
        private string _gtinCode;
        public string gtinCode { get { return _gtinCode; } set { _gtinCode = value; OnPropertyChanged("gtinCode"); } }
        private string _pinCode;
        public string pinCode { get { return _pinCode; } set { _pinCode = value; OnPropertyChanged("pinCode"); } }
        private string _tnvedProductName;
        public string tnvedProductName { get { return _tnvedProductName; } set { _tnvedProductName = value; OnPropertyChanged("tnvedProductName"); } }
        private double _spiritPercent;
        public double spiritPercent { get { return _spiritPercent; } set { _spiritPercent = value; OnPropertyChanged("spiritPercent"); } }
        private double _containerCountInPack;
        public double containerCountInPack { get { return _containerCountInPack; } set { _containerCountInPack = value; OnPropertyChanged("containerCountInPack"); } }
        private double _quantityInPack;
        public double quantityInPack { get { return _quantityInPack; } set { _quantityInPack = value; OnPropertyChanged("quantityInPack"); } }
        private string _productId;
        public string productId { get { return _productId; } set { _productId = value; OnPropertyChanged("productId"); } }
        private string _declarationNumberForSnt;
        public string declarationNumberForSnt { get { return _declarationNumberForSnt; } set { _declarationNumberForSnt = value; OnPropertyChanged("declarationNumberForSnt"); } }
        private string _productNumberInDeclaration;
        public string productNumberInDeclaration { get { return _productNumberInDeclaration; } set { _productNumberInDeclaration = value; OnPropertyChanged("productNumberInDeclaration"); } }
        private string _productNumberInSnt;
        public string productNumberInSnt { get { return _productNumberInSnt; } set { _productNumberInSnt = value; OnPropertyChanged("productNumberInSnt"); } }
        private string _additionalInfo;
        public string additionalInfo { get { return _additionalInfo; } set { _additionalInfo = value; OnPropertyChanged("additionalInfo"); } }
        /// <summary>
        /// store and customerStore are TaxpayerStore objects from the taxpayer store web service,
        /// and Clone copies them by reference.
        /// </summary>
        private TaxpayerStore _store;
        public TaxpayerStore store { get { return _store; } set { _store = value; OnPropertyChanged("store"); } }
        private TaxpayerStore _customerStore;
        public TaxpayerStore customerStore { get { return _customerStore; } set { _customerStore = value; OnPropertyChanged("customerStore"); } }
        /// <summary>
        /// aliases and balances start as empty collections, never null, which CheckProductsCount
        /// relies on.
        /// </summary>
        private ObservableCollection<string> _aliases = new ObservableCollection<string>();
        public ObservableCollection<string> aliases { get { return _aliases; } set { _aliases = value; OnPropertyChanged("aliases"); } }
        private ObservableCollection<Operations.BalanceExtended> _balances = new ObservableCollection<Operations.BalanceExtended>();
        public ObservableCollection<Operations.BalanceExtended> balances { get { return _balances; } set { _balances = value; OnPropertyChanged("balances"); } }
        /// <summary>Marks the good correct for the virtual warehouse when its codes and quantities are filled in:
        /// a good kept in the virtual warehouse needs its TNVED code, unit and a balance that covers the quantity.</summary>
        public void CheckIsFullRequiredData()
        {
            // A name, a unit code and a quantity above 0 are always needed, while tnvedCode and
            // the balance check apply only when IsVS is true. Example: with IsVS true, quantity
            // 10, tnvedCode filled and balances holding 4 and 5, the sum of 9 is below 10, so the
            // result is false; with no balances chosen it would be true.
            IsCorrectVS = !string.IsNullOrWhiteSpace(productName) && !string.IsNullOrWhiteSpace(measureCode) && quantity > 0
                && (!IsVS || (!string.IsNullOrWhiteSpace(tnvedCode) && CheckProductsCount()));
        }
        /// <summary>Whether the chosen balances hold the quantity (none chosen: nothing to check).</summary>
        public bool CheckProductsCount()
        {
            // With no balances there is nothing to check, so the result is true. Otherwise the
            // TmpQuantity values must add up to at least quantity.
            return balances.Count == 0 || balances.Sum(b => b.TmpQuantity) >= quantity;
        }
        public WhProduct Clone()
        {
            // MemberwiseClone shares every reference field, so the two collections are replaced
            // below while store and customerStore stay shared.
            var p = (WhProduct)MemberwiseClone();
            // A new collection of the same strings lets the copy's aliases change without touching
            // the original's.
            p.aliases = new ObservableCollection<string>(aliases);
            // The copy gets a new collection holding the result of each balance's own Clone.
            p.balances = new ObservableCollection<Operations.BalanceExtended>(balances.Select(x => x.Clone()));
            return p;
        }
        /// <summary>Takes every value of the other product (the details window's edited copy).</summary>
        public void CopyValues(WhProduct p)
        {
            // Collection properties are assigned as references, so after this call this product
            // shares p's aliases and balances collections. Every setter runs its OnPropertyChanged
            // call.
            foreach (var prop in typeof(WhProduct).GetProperties().Where(pr => pr.CanWrite))
                prop.SetValue(this, prop.GetValue(p));
        }
    }
}

namespace InvoiceKazakhstan.ENUMs
{
    /// <summary>The kinds of universal forms of the virtual warehouse.</summary>
    public enum euFormType { BALANCE, BALANCE_CORRECTION, DETAILING, DT, ESF, FNO, IMPORT_DETAILING, KKM, MANUFACTURE, MOVEMENT, PHYSICAL_LABEL, REORGANIZATION, WRITE_OFF }
}
