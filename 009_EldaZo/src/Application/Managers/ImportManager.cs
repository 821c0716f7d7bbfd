/*
 * Imports supplier invoices from a remote service into the local warehouse database as delivery
 * documents, creating partners and goods as needed. The constructor builds the client from the
 * device server's settings, selects the current warehouse object and operator, and sets the thread
 * culture. PrepareDictionary must run before ProcessImportInvoices, because the per-line mapping
 * reads m_ExistingValroliaCodes without creating it. Each invoice from the list is fetched as XML,
 * skipped if already recorded, mapped line by line to goods, saved with its payment and invoice
 * row, and then confirmed remotely. Every client call overwrites m_ClientResponse, which LogRes
 * reads after a failure, and the product catalogue is downloaded at most once per instance after
 * it parses.
 */
using EldaZo.Application.Client;
using EldaZo.Application.Helpers;
using EldaZo.Application.Models;
using Telbebex.Common;
using static Telbebex.Common.CommonModule;
using Telbebex.Operations;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;
using TelbebexUtilityCenter.Operations;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;

namespace EldaZo.Application.Managers
{
    internal partial class ImportManager
    {
        #region VarsAndProps
        DataTable dtResult;
        /// <summary>
        /// Maps a supplier item code, trimmed and cut to 15 characters, to a local good ID.
        /// PrepareDictionary fills it, and GetOrCreateNewItem adds each good it links or creates,
        /// so later lines in the same run reuse that good.
        /// </summary>
        Dictionary<string, int> m_ExistingValroliaCodes;
        /// <summary>
        /// Set only after a catalogue has been downloaded and parsed. A failed download leaves it
        /// false, so the next unmapped code tries the download again.
        /// </summary>
        bool m_LastCatalogLoaded;
        string m_PriceOut;
        string m_PriceOutNoDiscount;
        string m_DiscountValue;
        string m_DefaultMeasure;
        int m_DefaultGroupID;
        string sql;
        private readonly DeviceServer _deviceServer;
        private readonly IServerLogManager _serverLogManager;
        private readonly ITranslateManager _translateManager;
        private readonly MARSClient _client;
        private readonly int _userId;
        private readonly string _country;
        /// <summary>
        /// When true, a mapped good whose name differs from the invoice's article name is renamed
        /// to match the invoice.
        /// </summary>
        private readonly bool _replaceExistingItemName;
        private JsonSerializerSettings JSONSettings { get; set; } = new JsonSerializerSettings
        {
            NullValueHandling = NullValueHandling.Ignore,
            MissingMemberHandling = MissingMemberHandling.Ignore,
        };
        /// <summary>
        /// Holds the parsed catalogue that CreateTelbebexItemWithValroliaCatalog searches. It is
        /// replaced only when a download succeeds.
        /// </summary>
        private DocumentProductCatalogue m_ValroliaCatalog = new DocumentProductCatalogue();
        /// <summary>
        /// Holds the latest response from whichever client call ran last. The failure branches pass
        /// it to LogRes straight after the call, before any other call can overwrite it.
        /// </summary>
        private Response m_ClientResponse = new Response();
        #endregion
        #region ConstructorAndPropBulder
        public ImportManager(DeviceServer deviceServer, IServerLogManager serverLogManager, ITranslateManager translateManager, string country)
        {
            _deviceServer = deviceServer;
            _serverLogManager = serverLogManager;
            _translateManager = translateManager;
            _country = country;
            // The client takes two string options, the country, a flag, the address and the
            // password, all from the device server record.
            _client = new MARSClient(
                _deviceServer.StringOption1,
                _deviceServer.StringOption2,
                country,
                _deviceServer.BoolOption0,
                _deviceServer.HTTPAddress,
                _deviceServer.UserPassword);
            _replaceExistingItemName = _deviceServer.BoolOption1;
            m_LastCatalogLoaded = false;

            // Makes a warehouse object current, since later code reads
            // GlobalData.WHPro.objects.Object. It uses the object named by ServerObject, and
            // object ID 1 when the name is empty or not found.
            if (deviceServer.ServerObject.Length > 0)
            {
                object tmpObj;
                tmpObj = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT ID FROM objects WHERE Name = ?", deviceServer.ServerObject);
                if (tmpObj != null)
                {
                    GlobalData.WHPro.objects.Find(long.Parse(tmpObj.ToString()));
                }
                else
                {
                    GlobalData.WHPro.objects.Find(1);
                }
            }
            else
            {
                GlobalData.WHPro.objects.Find(1);
            }

            // -1 means no default group. If the LIKE lookup finds no row, ExecuteScalar's null
            // makes the unboxing cast throw, the empty catch swallows it, and the value stays -1.
            m_DefaultGroupID = -1;
            if (_deviceServer.GoodsGroup.Length > 0)
            {
                try
                {
                    m_DefaultGroupID = (int)GlobalData.WHPro.dbApp.ExecuteScalar("SELECT TOP 1 [ID] FROM [GoodsGroups] WHERE [Name] LIKE ?", _deviceServer.GoodsGroup);
                }
                catch (Exception)
                {

                }
            }

            try
            {
                // The operator name is OptionList with spaces and trailing semicolons stripped, so
                // " admin; " becomes "admin". If the lookup fails or throws, operator ID 1 is
                // used.
                if (GlobalData.WHPro.users.QuickFind(_deviceServer.OptionList.Trim().TrimEnd(';').Trim()) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind)
                {
                    _userId = GlobalData.WHPro.users.User.ID;
                }
                else
                {
                    _userId = 1;
                }
            }
            catch (Exception)
            {
                _userId = 1;
            }

            // Makes the chosen operator current only when no user is loaded yet, which shows as ID
            // 0.
            if (GlobalData.WHPro.users.User.ID == 0)
            {
                GlobalData.WHPro.users.Find(_userId);
            }

            // Applies a Bulgarian culture with "." as the decimal separator to the thread. It also
            // replaces the short date pattern copied from the server with dd.MM.yyyy. Number
            // formatting in later string filters depends on this: a tax rate of 9.5 is written as
            // "9.5", not "9,5".
            CultureInfo culture = SetUICulture("bg-BG");
            culture.NumberFormat.NumberDecimalSeparator = ".";
            culture.DateTimeFormat.ShortDatePattern = "dd.MM.yyyy";
            Thread.CurrentThread.CurrentCulture = culture;
        }

        /// <summary>
        /// Builds the culture but does not apply it; the caller assigns the result. It keeps the
        /// date and time separators and short patterns of the current culture, and forces "." for
        /// decimals and currency and "-" for the negative sign.
        /// </summary>
        public CultureInfo SetUICulture(string cultureName)
        {
            if (cultureName == null)
                throw new ArgumentNullException("cultureName");

            //Create culture based on cultureName
            CultureInfo culture = new CultureInfo(cultureName);
            CultureInfo serverCulture = new CultureInfo(CultureInfo.CurrentCulture.Name);

            culture.NumberFormat.NumberDecimalSeparator = ".";
            culture.NumberFormat.CurrencyDecimalSeparator = ".";
            culture.NumberFormat.NegativeSign = "-";

            culture.DateTimeFormat.DateSeparator = serverCulture.DateTimeFormat.DateSeparator;
            culture.DateTimeFormat.ShortDatePattern = serverCulture.DateTimeFormat.ShortDatePattern;
            culture.DateTimeFormat.TimeSeparator = serverCulture.DateTimeFormat.TimeSeparator;
            culture.DateTimeFormat.ShortTimePattern = serverCulture.DateTimeFormat.ShortTimePattern;
            //Set culture for date,time, numbers and etc..
            return culture;
        }
        #endregion
        #region ImportMthodes
        /// <summary>
        /// Reloads the goods nomenclature and rebuilds the code map from every row whose trimmed
        /// Catalog3 is longer than one character. Codes are stored left-padded to 15, so trimming
        /// recovers the plain code: "ABC123" is stored as nine spaces plus "ABC123" and read back
        /// as "ABC123". When codes repeat, the first row's ID is kept.
        /// </summary>
        internal void PrepareDictionary()
        {
            m_ExistingValroliaCodes = new Dictionary<string, int>();
            DataRow[] dataRows = new DataRow[] { };
            GlobalData.WHPro.goods.Load(true, false);

            foreach (DataRow row in GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select("LEN(TRIM(Catalog3))> 1"))
            {
                string code = row["Catalog3"].ToString();
                code = code.Substring(0, Math.Min(code.Length, 15)).Trim();
                if (!m_ExistingValroliaCodes.ContainsKey(code))
                {
                    m_ExistingValroliaCodes.Add(code, (int)row["ID"]);
                }
            }
        }
        /// <summary>
        /// Stops after logging if the list call does not return 200.
        /// </summary>
        internal void ProcessImportInvoices()
        {
            _serverLogManager.WriteMessageWithColor(MessageType.Information, $"Import of invoices", false);

            m_ClientResponse = _client.GetInvoicesList();
            if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
            {
                LogRes(m_ClientResponse);
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringImportInvoices"), false);
                return;
            }

            var invoices = JsonHelper.ToClass<InvoicesListDTO>(m_ClientResponse.RawResponse);
            // A missing or empty list ends the import without a message.
            if (invoices == null || invoices?.Count == 0)
            {
                return;
            }

            // Invoices are handled in date order, then by number, so deliveries are created
            // chronologically. A failure inside one document only returns from that document, and
            // the loop goes on to the next.
            foreach (var doc in invoices.Documents.OrderBy(d => d.DocumentDate).ThenBy(d => d.DocumentNumber))
            {
                ProcessSingleDocumentByID(doc.DocumentId);
            }
        }

        /// <summary>
        /// The list comes back as JSON, but each single invoice is read as XML into
        /// ValroliaInvoiceMessage.
        /// </summary>
        private void ProcessSingleDocumentByID(string documentId)
        {
            m_ClientResponse = _client.GetInvoiceByID(documentId);
            if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
            {
                LogRes(m_ClientResponse);
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringImportInvoices"), false);
                return;
            }

            ValroliaInvoiceMessage m_ValroliaInvoice = new ValroliaInvoiceMessage();
            using (StringReader reader = new StringReader(m_ClientResponse.RawResponse))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(ValroliaInvoiceMessage));
                m_ValroliaInvoice = (ValroliaInvoiceMessage)serializer.Deserialize(reader);
            }

            Invoic invoice = m_ValroliaInvoice.Documents.Invoic;
            _serverLogManager.WindowsNotificationWithColorLog(MessageType.Information, "Importing " + invoice.Header.InvoiceNumber, false);

            // An invoice already recorded locally is not imported again. It is only confirmed
            // remotely.
            if (InvoiceAlreadyImported(invoice.Header.InvoiceNumber))
            {
                // confirm invoice
                m_ClientResponse = _client.ConfirmInvoice(documentId);
                // Confirmation counts as successful only with 201 Created, not 200.
                if (m_ClientResponse.StatusCode != HttpStatusCode.Created)
                {
                    LogRes(m_ClientResponse);
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringConfirmationOfInvoice"), false);
                    return;
                }

                return;
            }

            var partnerData = new DataRow[] { };

            double currentSum = 0;

            // find partner
            if (!string.IsNullOrEmpty(invoice.Header.Seller.VAT))
            {
                partnerData = GlobalData.WHPro.partners.NomenclatureDataSet.Tables[0]
                .Select(
                string.Format("TaxNo = '{0}'", invoice.Header.Seller.VAT));
            }

            // find by gln
            if (partnerData.Length == 0 && !string.IsNullOrEmpty(invoice.Header.Seller.GLN))
            {
                partnerData = GlobalData.WHPro.partners.NomenclatureDataSet.Tables[0]
                .Select(
                string.Format("Bulstat = '{0}'", invoice.Header.Seller.GLN));
            }

            // With no match, a new client partner is built from the seller's GLN, VAT number and
            // name. Add makes it the current partner, whose ID the delivery then reads.
            if (partnerData.Length == 0)
            {
                TPartner newPartner = new TPartner();
                newPartner.GroupID = -1;
                newPartner.Bulstat = invoice.Header.Seller.GLN;
                newPartner.TaxNo = invoice.Header.Seller.VAT;
                newPartner.Company = invoice.Header.Seller.Name;
                newPartner.DisplayCompany = newPartner.Company;
                newPartner.Type = PartnerType.Client;
                GlobalData.WHPro.partners.Partner = ValidateStringFields(newPartner);
                GlobalData.WHPro.partners.Add(false);
            }
            else
            {
                GlobalData.WHPro.partners.Find((int)partnerData[0]["ID"]);
            }

            // The delivery takes its partner, object and operator from the current selections, and
            // the invoice date without its time part.
            var warehouseProOperation = new Telbebex.Operations.Delivery(GlobalData.WHPro.dbApp, GlobalData.WHPro.dbApp, GlobalData.WHPro.config);
            warehouseProOperation.ClearOperation();
            warehouseProOperation.PartnerID = GlobalData.WHPro.partners.Partner.ID;
            warehouseProOperation.ObjectID = GlobalData.WHPro.objects.Object.ID;
            warehouseProOperation.OperatorID = _userId;
            warehouseProOperation.DocDate = invoice.Header.InvoiceDate.Date;
            warehouseProOperation.DocNote = "Telbebex Utility Center";

            foreach (Line entry in invoice.Lines)
            {
                // The invoice's code is looked up exactly as given, while map keys were trimmed
                // when PrepareDictionary built the map.
                if (!m_ExistingValroliaCodes.ContainsKey(entry.SupplierItemCode))
                {
                    entry.TelbebexGoodID = CreateTelbebexItemWithValroliaCatalog(
                        entry.SupplierItemCode,
                        entry.ArticleName,
                        entry.UnitOfMeasure,
                        entry.TaxRate);
                }
                else
                {
                    entry.TelbebexGoodID = m_ExistingValroliaCodes[entry.SupplierItemCode];
                }

                // 0 means the line could not be mapped. The whole invoice is then abandoned,
                // unsaved and unconfirmed, but goods created or renamed for earlier lines stay in
                // place.
                if (entry.TelbebexGoodID == 0)
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringMappingItem"), false);
                    return;
                }

                GlobalData.WHPro.goods.Find(entry.TelbebexGoodID);

                if (_replaceExistingItemName)
                {
                    TGood currentGood = GlobalData.WHPro.goods.Good;
                    if (entry.ArticleName != currentGood.Name)
                    {
                        currentGood.Name = entry.ArticleName;
                        currentGood.DisplayName = currentGood.Name;
                        GlobalData.WHPro.goods.Good = currentGood;
                        GlobalData.WHPro.goods.Edit();
                    }
                }

                // A zero quantity becomes 1 so the unit price below never divides by zero.
                if (entry.QuantityInvoice == 0)
                {
                    entry.QuantityInvoice = 1;
                }

                // PriceIn is the tax-inclusive unit price. A line total of 24.00 for quantity 3
                // gives 8.00, and for quantity 0, replaced by 1, gives 24.00. PriceOut and VAT
                // come from the good, not from the invoice.
                OperationData operationData = new OperationData
                {
                    Location = GlobalData.WHPro.objects.Object.Name,
                    GoodID = GlobalData.WHPro.goods.Good.ID,
                    Code = GlobalData.WHPro.goods.Good.Code,
                    Barcode1 = GlobalData.WHPro.goods.Good.BarCode1,
                    Catalog1 = GlobalData.WHPro.goods.Good.Catalog1,
                    Name = GlobalData.WHPro.goods.Good.Name,
                    Measure = GlobalData.WHPro.goods.Good.Measure1,
                    Quantity = entry.QuantityInvoice,
                    Discount = 0,
                    PriceIn = entry.TotalPriceIncludingTax / entry.QuantityInvoice,
                    PriceOut = GlobalData.WHPro.goods.Good.PriceOut2,
                    VATValue = GlobalData.WHPro.goods.Good.VATValue,
                    Ratio = 1,
                    CurrencyID = 1,
                    CurrencyRate = 1,
                    IsRecipe = GlobalData.WHPro.goods.Good.IsRecipe,
                    ProductionDate = DateTime.Today,
                    IsFixedPrice = false,
                    StoreQuantity = GlobalData.WHPro.goods.Good.Qtty,
                    EndDate = DateTime.Today,
                    Note = "Telbebex Utility Center"
                };

                warehouseProOperation.AddOperationRow(operationData);
                // The sum of tax-inclusive line totals becomes the payment amount in
                // SaveOperation.
                currentSum = currentSum + entry.TotalPriceIncludingTax;
            }

            // If saving fails, the invoice is not confirmed remotely.
            if (SaveOperation(warehouseProOperation, currentSum, invoice.Header.InvoiceNumber, invoice.Header.InvoiceDate) == false)
            {
                return;
            }

            currentSum = 0;
            m_ClientResponse = _client.ConfirmInvoice(documentId);
            if (m_ClientResponse.StatusCode != HttpStatusCode.Created)
            {
                LogRes(m_ClientResponse);
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringConfirmationOfInvoice"), false);
                return;
            }
            _serverLogManager.WindowsNotificationWithColorLog(MessageType.Success, _translateManager.GetTranslate("strSuccessfulImportOfInvoice") + ": " + invoice.Header.InvoiceNumber, false);
        }

        /// <summary>
        /// The supplier's number is checked in the column its country's CreateInvoice variant
        /// writes it to: InvoiceNumber for BG and ExternalInvoiceNumber for others. Opertype 1 is
        /// the type those inserts use. The country check ignores case.
        /// </summary>
        private bool InvoiceAlreadyImported(string invoiceNumber)
        {
            if (_country.ToUpper().Equals("BG"))
            {
                return GlobalData.WHPro.dbApp.ExecuteScalar("SELECT 1 FROM documents WHERE InvoiceNumber = ? AND Opertype = ?", invoiceNumber, 1) != null;
            }
            else
            {
                return GlobalData.WHPro.dbApp.ExecuteScalar("SELECT 1 FROM documents WHERE ExternalInvoiceNumber = ? AND Opertype = ?", invoiceNumber, 1) != null;
            }
        }

        [Obsolete]
        private static WarehouseProOperation InitializeWHOperation()
        {
            DeliveryOperation whDeliveryOperation = new DeliveryOperation(GlobalData.WHPro);
            whDeliveryOperation.Init(
                GlobalData.WHPro.partners.Partner,
                GlobalData.WHPro.objects.Object);
            return whDeliveryOperation;
        }

        /// <summary>
        /// If the operation has payments enabled, it sets up a payment against the next expected
        /// document number. The last payment row then gets the total rounded to 2 decimals, paid in
        /// cash. Validation failures are logged and return false, and so do exceptions thrown
        /// anywhere in the method.
        /// </summary>
        private bool SaveOperation(operations warehouseProOperation, double currentSum, string invoiceNumber, DateTime invoiceDate)
        {
            try
            {
                if (warehouseProOperation.Options.HasPayment)
                {
                    warehouseProOperation.InitPayment(true, (long)warehouseProOperation.GetSupposedNextAcct());
                    var lastPaymentId = warehouseProOperation.Payment.PaymentTable.Rows.Count - 1;
                    warehouseProOperation.Payment.PaymentTable.Rows[lastPaymentId]["Qtty"] = CommonModule.MIRound(currentSum, 2);
                    warehouseProOperation.Payment.PaymentTable.Rows[lastPaymentId]["Type"] = TPaymentType.Cash;

                }

                if (warehouseProOperation.Validate() == false)
                {
                    _serverLogManager.WriteMessageWithColor(MessageType.Error, warehouseProOperation.InvalidData.Message.ToString(), false);
                    return false;
                }

                // The invoice row is written only after a successful save, using the document
                // number the save assigned.
                if (warehouseProOperation.Save(true))
                {
                    CreateInvoice(warehouseProOperation.DocNumber, invoiceNumber, invoiceDate);
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(MessageType.Error, ex.Message, false);
                return false;
            }
        }

        /// <summary>
        /// BG stores the supplier's invoice number as the document's own number; every other
        /// country gets a new local number and keeps the supplier's number as external.
        /// </summary>
        private void CreateInvoice(int acct, string invoiceNumber, DateTime invoiceDate)
        {
            if (_country.ToUpper().Equals("BG"))
            {
                CreateInvoiceBG(acct, invoiceNumber, invoiceDate);
            }
            else
            {
                CreateInvoiceRO(acct, invoiceNumber, invoiceDate);
            }
        }

        /// <summary>
        /// The new local number is one more than the highest numeric InvoiceNumber among the listed
        /// operation types with DocumentType 0, so a maximum of 1500 gives 1501. It is 1 when no
        /// row exists.
        /// </summary>
        private void CreateInvoiceRO(int acct, string invoiceNumber, DateTime invoiceDate)
        {
            // The partner's MOL, or an empty string, is written as the recipient.
            var mol = "";
            long invoiceNumberMR;
            if (GlobalData.WHPro.partners.Partner.MOL != null)
            {
                mol = GlobalData.WHPro.partners.Partner.MOL.ToString();
            }
            var maxInvoiceNumber = GlobalData.WHPro.dbApp.ExecuteScalar(
                "SELECT TOP 1 CASE IsNumeric(InvoiceNumber) WHEN 1 THEN CAST(InvoiceNumber AS float) ELSE 0 END FROM documents " +
                " WHERE OperType IN (1, 1001, 2001, 3001, 42, 1042, 2042, 3042)  AND DocumentType = 0 ORDER BY 1 DESC");
            // The new number is one more than the stored maximum; if it comes back as a
            // float text such as "123.0", TryParse fails and the number becomes 1.
            if (maxInvoiceNumber != null)
            {
                long.TryParse(maxInvoiceNumber.ToString(), out invoiceNumberMR);
                invoiceNumberMR++;
            }
            else
                invoiceNumberMR = 1;

            GlobalData.WHPro.dbApp.ExecuteNonQuery
            (@"INSERT INTO Documents(Acct, InvoiceNumber, OperType, InvoiceDate, DocumentType, ExternalInvoiceDate, ExternalInvoiceNumber, PaymentType, Recipient, EGN, Provider, TaxDate, Reason, Description, Place) 
                      VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", acct, invoiceNumberMR, 1, invoiceDate.Date, 0, null, invoiceNumber, 1, mol, " ", " ", invoiceDate.Date, " ", " ", " ");
        }

        /// <summary>
        /// The supplier's invoice number goes straight into InvoiceNumber, and
        /// ExternalInvoiceNumber is written as a blank.
        /// </summary>
        private void CreateInvoiceBG(int acct, string invoiceNumber, DateTime invoiceDate)
        {
            var mol = "";
            if (GlobalData.WHPro.partners.Partner.MOL != null)
            {
                mol = GlobalData.WHPro.partners.Partner.MOL.ToString();
            }
            GlobalData.WHPro.dbApp.ExecuteNonQuery
            (@"INSERT INTO Documents(Acct, InvoiceNumber, OperType, InvoiceDate, DocumentType, ExternalInvoiceDate, ExternalInvoiceNumber, PaymentType, Recipient, EGN, Provider, TaxDate, Reason, Description, Place) 
                      VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", acct, invoiceNumber, 1, invoiceDate.Date, 0, null, " ", 1, mol, " ", " ", invoiceDate.Date, " ", " ", " ");
        }

        /// <summary>
        /// Looks up the code in the supplier catalogue to get richer item data, and falls back to
        /// the invoice line's own data.
        /// </summary>
        private int CreateTelbebexItemWithValroliaCatalog(
            string supplierItemCode,
            string articleName,
            string unitOfMeasure,
            int taxRate)
        {

            // The catalogue is downloaded on first need only. After a gateway timeout it is tried
            // once more, and any other failure returns 0 without marking it loaded.
            if (!m_LastCatalogLoaded)
            {
                _serverLogManager.WriteMessageWithColor(MessageType.Information, $"Getting VALROLIA catalog", false);

                m_ClientResponse = _client.GetProductCatalog();
                if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
                {
                    LogRes(m_ClientResponse);
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringImportCatalog"), false);
                    if (m_ClientResponse.StatusCode == HttpStatusCode.GatewayTimeout)
                    {
                        m_ClientResponse = _client.GetProductCatalog();
                        if (m_ClientResponse.StatusCode != HttpStatusCode.OK)
                        {
                            LogRes(m_ClientResponse);
                            _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringImportCatalog"), false);
                            return 0;
                        }
                    }
                    else
                    {
                        return 0;
                    }
                }

                using (StringReader reader = new StringReader(m_ClientResponse.RawResponse))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(DocumentProductCatalogue));
                    m_ValroliaCatalog = (DocumentProductCatalogue)serializer.Deserialize(reader);
                }
                m_LastCatalogLoaded = true;
            }

            // The first catalogue line that is not deleted and has the same code provides the
            // description, unit, pack size (used as the ratio), EAN and other codes.
            foreach (var catalogLine in m_ValroliaCatalog.ProductCatalogueLines.Lines)
            {
                if (!catalogLine.LineItem.Deleted && catalogLine.LineItem.SupplierItemCode == supplierItemCode)
                {
                    return GetOrCreateNewItem(
                        catalogLine.LineItem.ItemDescription,
                        catalogLine.LineItem.UnitOfMeasure,
                        catalogLine.LineItem?.PackDetails?.UnitPacksize,
                        catalogLine.LineItem.SupplierItemCode,
                        catalogLine.LineItem.EAN,
                        catalogLine.LineItem.TaxRate,
                        catalogLine.LineItem.OtherCodes.OtherCodesList);
                }
            }

            // Without a catalogue match, the item uses the invoice line's name, unit and tax rate,
            // with ratio 1 and a blank EAN.
            return GetOrCreateNewItem(articleName, unitOfMeasure, 1, supplierItemCode, " ", taxRate);
        }

        /// <summary>
        /// Returns the ID of a good tied to the supplier code, or 0. It first tries to reuse an
        /// existing good by barcode and creates a new one only if that fails.
        /// </summary>
        private int GetOrCreateNewItem(string articleName, string unitOfMeasure, double? ratio, string supplierItemCode, string ean, double taxRate, List<OtherCode> otherCodes = null)
        {
            DataRow[] res = { };
            TGood changedGood = default(TGood);
            var barcodetypes = new string[] { "Barcode1", "Barcode2", "Barcode3" };

            if (otherCodes == null) otherCodes = new List<OtherCode>();
            // The main EAN is put first among the codes with type "ean", so it is searched before
            // the other codes. The filter below matches only that exact lowercase type.
            if (!String.IsNullOrEmpty(ean?.Trim())) otherCodes.Insert(0, new OtherCode { CodeType = "ean", CodeValue = ean });
            foreach (var item in otherCodes?.Where(oc => oc.CodeType == "ean"))
            {
                if (!string.IsNullOrEmpty(item.CodeValue.Trim()))
                {
                    foreach (var barcodetype in barcodetypes)
                    {
                        // The LIKE clauses also match barcode fields that contain the EAN as one
                        // entry of a longer list, such as the comma-joined BarCode3.
                        var getExistingBarcode = $"{barcodetype} = '{item.CodeValue.Trim()}' OR {barcodetype} LIKE '{item.CodeValue.Trim()},%' OR {barcodetype} LIKE '%,{item.CodeValue.Trim()}' OR {barcodetype} LIKE '%,{item.CodeValue.Trim()},%'";
                        res = GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select(getExistingBarcode);
                        // The first row found is used. Its Catalog3 is set to the padded supplier
                        // code, and if Edit succeeds the good is mapped and returned. If Edit
                        // fails, the search goes on.
                        if (res.Length > 0 && GlobalData.WHPro.goods.Find((int)res[0]["ID"]) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind)
                        {
                            changedGood = GlobalData.WHPro.goods.Good;
                            changedGood.Catalog3 = supplierItemCode.PadLeft(15);
                            GlobalData.WHPro.goods.Good = changedGood;
                            if (GlobalData.WHPro.goods.Edit())
                            {
                                m_ExistingValroliaCodes[supplierItemCode] = GlobalData.WHPro.goods.Good.ID;
                                return GlobalData.WHPro.goods.Good.ID;
                            }
                        }
                    }
                }
            }

            // VAT group 1 is the default when no group's VATValue equals the tax rate.
            int wantedVatGroup = 1;
            res = GlobalData.WHPro.vatgroups.NomenclatureDataSet.Tables[0].Select(string.Format("VATValue = {0}", taxRate));
            if (res.Length > 0)
            {
                wantedVatGroup = (int)res[0]["ID"];
            }

            // The new code is one more than the largest existing code. If a barcode match was
            // found but its Edit failed, changedGood still holds that good's other fields, and
            // they carry over into the new item.
            changedGood.Code = (GlobalData.WHPro.goods.GetMaxCode() + 1).ToString();
            changedGood.Name = articleName;
            changedGood.DisplayName = changedGood.Name;
            changedGood.Measure1 = unitOfMeasure;
            changedGood.Measure2 = changedGood.Measure1;
            // A missing or zero pack size becomes ratio 1.
            if (!ratio.HasValue || ratio.Value == 0) ratio = 1;
            changedGood.Ratio = ratio.Value;
            changedGood.Catalog3 = supplierItemCode.PadLeft(15);
            changedGood.BarCode1 = ean;

            if (otherCodes != null)
            {
                for (int i = 0; i < otherCodes.Count; i++)
                {
                    if (!string.IsNullOrEmpty(otherCodes[i].CodeValue))
                    {
                        // Only codes typed exactly "EAN" are added here, so the lowercase "ean"
                        // entry inserted above is not added again. The first new code fills
                        // BarCode2, and later ones are comma-joined into BarCode3 while the result
                        // stays under 255 characters. For example, with BarCode3 null, "111" gives
                        // ",111", trimmed to "111", and a later "222" gives "111,222".
                        if (String.IsNullOrEmpty(changedGood.BarCode2) && otherCodes[i].CodeType == "EAN" && !changedGood.BarCode1.Contains(otherCodes[i].CodeValue)) changedGood.BarCode2 = otherCodes[i].CodeValue;
                        else if (otherCodes[i].CodeType == "EAN" && !changedGood.BarCode1.Contains(otherCodes[i].CodeValue) && !changedGood.BarCode2.Contains(otherCodes[i].CodeValue) && !(changedGood.BarCode3 ?? "").Contains(otherCodes[i].CodeValue) && string.Join(",", new string[2] { changedGood.BarCode3, otherCodes[i].CodeValue }).Length < 255)
                            changedGood.BarCode3 = string.Join(",", new string[2] { changedGood.BarCode3, otherCodes[i].CodeValue }).Trim(',');
                    }
                }
            }

            // The tax rate is a percentage, so 20 is stored as 0.2.
            changedGood.VATValue = taxRate / 100.0;
            changedGood.VATGroupID = wantedVatGroup;
            changedGood.Discontinued = false;
            changedGood.IsVeryUsed = false;
            // Group IDs of 1 or below, including the -1 used when no group is set, leave the item
            // ungrouped as -1.
            changedGood.GroupID = m_DefaultGroupID <= 1 ? -1 : m_DefaultGroupID;
            GlobalData.WHPro.goods.Good = ValidateStringFields(changedGood);

            // After a successful Add the new good is mapped and its ID returned. Otherwise 0 is
            // returned, which the caller treats as a failed mapping.
            if (GlobalData.WHPro.goods.Add(false))
            {
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Information, $"Created item {supplierItemCode}, ID: {GlobalData.WHPro.goods.Good.ID}", false);
                m_ExistingValroliaCodes[supplierItemCode] = GlobalData.WHPro.goods.Good.ID;
                return GlobalData.WHPro.goods.Good.ID;
            }
            return 0;
        }

        /// <summary>
        /// Writes the request URL, method, status and body to the HTML log area. Regex.Unescape
        /// turns escape sequences such as \n in the body into real characters. Callers use the
        /// default Information level, even on failure.
        /// </summary>
        private void LogRes(Response clientResponse, MessageType messageType = MessageType.Information)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("URL: " + clientResponse.URL.ToString());
            sb.AppendLine("Method: " + clientResponse.Method.ToString());
            sb.AppendLine("StatusCode: " + clientResponse.StatusCode.ToString());
            sb.AppendLine("StatusDescription: " + clientResponse.StatusDescription.ToString());
            sb.AppendLine("RawResponse: " + Regex.Unescape(clientResponse.RawResponse.ToString()));
            sb.AppendLine();

            _serverLogManager.WriteHtmlArea(messageType, sb.ToString(), false);
        }
        #endregion
    }
}
