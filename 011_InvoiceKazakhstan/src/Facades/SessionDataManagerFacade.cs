/*
 * Keeps, in static fields, the state that the module's windows and service facades share. That
 * state covers the login settings and session id, the picked documents, the texts and signatures
 * to send, the cached virtual-warehouse stores and the warehouse lists. The service facades read
 * what they send from here, so the matching setter must run before the call that depends on it. It
 * also maps service documents onto the warehouse database. It finds goods by name and partners by
 * TIN, records links in InvoiceKZDocumentsInfo, keeps good and balance profiles, posts deliveries,
 * lists operations and stores SNT drafts as XML files. Failures reach the user through ShowMessage
 * and the server log through WriteLog.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Xml.Serialization;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Models;
using InvoiceKazakhstan.SignatureService;
using InvoiceKazakhstan.SntWebService;
using InvoiceKazakhstan.TaxpayerStoreWebService;
using InvoiceKazakhstan.UploadInvoiceService;
using InvoiceKazakhstan.VstoreBalanceWebService;
using Telbebex.Common;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>An SNT kept as a draft, with the warehouse document and parties it was made for.</summary>
    public class SntDraft
    {
        /// <summary>
        /// Kept as the text it had in the document list; LoadSntDrafts hands it back unchanged.
        /// </summary>
        public string whNumber;
        /// <summary>
        /// Only the ids are stored, not the partner or object data, so a loaded draft points at
        /// whatever those warehouse records hold at that time.
        /// </summary>
        public int partnerId;
        public int objectId;
        /// <summary>
        /// Public fields are what XmlSerializer writes, so the whole SNT, with every product set,
        /// goes into the draft file.
        /// </summary>
        public SntV1 snt;
    }

    /// <summary>
    /// The state of the module's session: the settings it logs in with, the documents the user has
    /// picked, what is to be signed and sent, the virtual-warehouse stores, and the warehouse
    /// lookups and writes the documents need (Telbebex.Data.Database of GlobalData.WHPro).
    /// </summary>
    internal static class SessionDataManagerFacade
    {
        /// <summary>The running server (last one created); its settings and log.</summary>
        internal static Invoice_Kazakhstan server;
        /// <summary>The open manager window, null while the module is not started.</summary>
        internal static UserControls.InvoiceKZManagerWindow test { get { return (UserControls.InvoiceKZManagerWindow)managerWindow; } set { managerWindow = value; } }
        // Held as object so that the facade loads where WPF is absent (Mono); only the window's code needs it.
        private static object managerWindow;
        /// <summary>Set when an editor has sent its document, so the lists are loaded again.</summary>
        internal static bool DocumentHasBeenSent;
        /// <summary>Unit of measure code → Russian name (InvoiceKZMeasureUnits).</summary>
        internal static Dictionary<string, string> measureCodes = new Dictionary<string, string>();
        /// <summary>
        /// RemoveSntDraft drops the entries of a removed number from this list as well as deleting
        /// the file; LoadSntDrafts builds its own list and does not fill this one.
        /// </summary>
        internal static List<MySntInfo> draftSntList = new List<MySntInfo>();

        /// <summary>
        /// args is passed by ref so that a worker can hand back a whole new array.
        /// ExecuteWithCancelation copies the result to the caller only when the work finishes.
        /// </summary>
        internal delegate void ArgsHandler(ref object[] args);

        /// <summary>
        /// Every text starts empty and every setter turns null into "", so none of the getters
        /// returns null.
        /// </summary>
        private static string sessionId = "", userTin = "", userPassword = "", authCertPath = "", authCertPin = "",
            signCertPath = "", signCertPin = "", retailUserName = "", reason = "", invoiceSignatureIdWithReason = "",
            sntSignature = "", gsvsCode = "", tnvedName = "";
        /// <summary>
        /// 0 until set, either directly or from the first accepted entry of an upload reply.
        /// </summary>
        private static long currentInvoiceId;
        /// <summary>
        /// Never null: setSelectedIdList turns null into an empty array, so callers can pass it on
        /// without a check.
        /// </summary>
        private static long[] selectedIdList = new long[0];
        /// <summary>
        /// Read only at call time by getInvoiceBodyString and getInvoiceUploadInfoList, so it must
        /// be set before either of them runs.
        /// </summary>
        private static InvoiceV2 currentInvoice;
        private static MySntInfo selectedMySntInfo;
        private static MyInvoiceInfo2 selectedMyInvoiceInfo;
        private static MyOperationInfo selectedMyOperationInfo;
        private static Delivery deliveryForLink;
        private static TaxpayerStoreWithOvdLicenseData selectedPartnerStore;
        /// <summary>
        /// Null means either not read yet or the last read failed. In both cases getStores asks the
        /// service again, and clearServices puts it back to null.
        /// </summary>
        private static TaxpayerStore[] stores;
        /// <summary>
        /// Filled from the Users table on the first getOperatorList call and then reused for the
        /// life of the process.
        /// </summary>
        private static ObservableCollection<Operator> operators;
        /// <summary>
        /// Filled from the PaymentTypes table on the first getPaymentTypesList call and then
        /// reused.
        /// </summary>
        private static ObservableCollection<PaymentType> paymentTypes;
        private static Operator selectedOperator;
        private static PaymentType selectedPaymentType;

        #region Settings and session

        internal static void setUserTin(string tin) { userTin = tin ?? ""; }
        internal static string getUserTin() { return userTin; }
        /// <summary>The TIN the documents and records of this session belong to.</summary>
        internal static string getSessionTin() { return userTin; }
        internal static void setUserPassword(string password) { userPassword = password ?? ""; }
        internal static string getPassword() { return userPassword; }
        /// <summary>
        /// Returns the value held in memory, the same one getPassword gives.
        /// </summary>
        internal static string LoadLastUserPassword() { return userPassword; }
        internal static void setAuthCertPath(string path) { authCertPath = path ?? ""; }
        internal static string getAuthCertificatePath() { return authCertPath; }
        internal static void setAuthCertPin(string pin) { authCertPin = pin ?? ""; }
        internal static string getAuthCertificatePin() { return authCertPin; }
        /// <summary>
        /// Returns the pin held in memory, the same one getAuthCertificatePin gives.
        /// </summary>
        internal static string LoadLastAuthCertPin() { return authCertPin; }
        internal static void setSignCertPath(string path) { signCertPath = path ?? ""; }
        internal static string getSignCertificatePath() { return signCertPath; }
        internal static void setSignCertPin(string pin) { signCertPin = pin ?? ""; }
        internal static string getSignCertificatePin() { return signCertPin; }
        internal static void SetRetailUserName(string name) { retailUserName = name ?? ""; }
        internal static string GetRetailUserName() { return retailUserName; }
        internal static void setSessionId(string id) { sessionId = id ?? ""; }
        internal static string getSessionId() { return sessionId; }

        /// <summary>The authentication certificate of the key store (PKCS#12), base64.</summary>
        internal static string getX509AuthCertificate() { return ExportCertificate(authCertPath, authCertPin); }
        /// <summary>The signing certificate of the key store (PKCS#12), base64.</summary>
        internal static string getX509SignCertificate() { return ExportCertificate(signCertPath, signCertPin); }

        /// <summary>
        /// Opens the key store file with its pin and returns RawData, the DER-encoded certificate
        /// without the private key. A wrong path or pin throws to the caller.
        /// </summary>
        private static string ExportCertificate(string path, string pin)
        {
            return Convert.ToBase64String(new X509Certificate2(path, pin).RawData);
        }

        /// <summary>The seller name of the documents: the warehouse's own (default) company.</summary>
        internal static string getUserSellerName()
        {
            // Takes the name of the Registration row whose IsDefault is -1, trimmed. When there is
            // none, or its value is DBNull, the result is an empty string.
            object company = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select Company From Registration Where IsDefault = -1", new object[0]);
            return company == null || company == DBNull.Value ? string.Empty : company.ToString().Trim();
        }

        /// <summary>The service clients are built again with the next call (new login data).</summary>
        internal static void clearServices()
        {
            // The session is closed first, then each service facade is cleared and the cached
            // stores are dropped, so the next call logs in and reads the stores again.
            SessionServiceOperationsFacade.CloseSession();
            UploadInvoiceServiceOperationFacade.Clear();
            SntWebServiceOperationFacade.Clear();
            UFormWebServiceOperationsFacade.Clear();
            TaxpayerStoreWebServiceOperationsFacade.Clear();
            VstoreBalanceWebServiceOperationFacade.Clear();
            VstoreXSDServiceFacade.Clear();
            stores = null;
        }

        #endregion

        #region Picked documents

        internal static void setSelectedMySntInfo(MySntInfo info) { selectedMySntInfo = info; }
        internal static MySntInfo getSelectedMySntInfo() { return selectedMySntInfo; }
        internal static void setSelectedMyInvoiceInfo(MyInvoiceInfo2 info) { selectedMyInvoiceInfo = info; }
        internal static MyInvoiceInfo2 getSelectedMyInvoiceInfo() { return selectedMyInvoiceInfo; }
        internal static void SetSelectedMyOperationInfo(MyOperationInfo info) { selectedMyOperationInfo = info; }
        internal static MyOperationInfo GetSelectedMyOperationInfo() { return selectedMyOperationInfo; }
        internal static void setDeliveryForLink(Delivery delivery) { deliveryForLink = delivery; }
        internal static Delivery getDeliveryForLink() { return deliveryForLink; }
        internal static void setSelectedPartnerStore(TaxpayerStoreWithOvdLicenseData store) { selectedPartnerStore = store; }
        internal static TaxpayerStoreWithOvdLicenseData getSelectedPartnerStore() { return selectedPartnerStore; }
        internal static void SetGsvsCode(string code) { gsvsCode = code ?? ""; }
        internal static string GetGsvsCode() { return gsvsCode; }
        internal static void SetTnvedName(string name) { tnvedName = name ?? ""; }
        internal static string GetTnvedName() { return tnvedName; }

        #endregion

        #region What is signed and sent

        /// <summary>
        /// Must be called before the body or upload list is read, since both write this invoice as
        /// XML at the moment they are called.
        /// </summary>
        internal static void setCurrentInvoice(InvoiceV2 invoice) { currentInvoice = invoice; }
        /// <summary>The current invoice as the XML text that is signed and sent.</summary>
        internal static string getInvoiceBodyString() { return ParsingManager.ToXml(currentInvoice); }
        /// <summary>
        /// Sets the id directly; the overload below takes it from an upload reply.
        /// </summary>
        internal static void setCurrentInvoiceId(long id) { currentInvoiceId = id; }
        internal static long getCurrentInvoiceId() { return currentInvoiceId; }

        /// <summary>
        /// The id the service gave the sent invoice becomes the current one. Declined invoices
        /// show their errors; then false.
        /// </summary>
        internal static bool setCurrentInvoiceId(SyncInvoiceResponse response)
        {
            // Only the first accepted entry counts: with entries for ids 12 and 13, 12 becomes
            // current.
            if (response != null && response.acceptedSet != null && response.acceptedSet.Length > 0)
            {
                currentInvoiceId = response.acceptedSet[0].id;
                return true;
            }
            // The error texts of all declined entries are joined with new lines, and entries
            // without errors are skipped. A null reply, or one with neither set, returns false
            // with no message.
            if (response != null && response.declinedSet != null)
                ShowMessage(string.Join("\n", response.declinedSet.Where(d => d.errors != null).SelectMany(d => d.errors).Select(e => e.text)));
            return false;
        }

        /// <summary>The current invoice to upload; its signature is put on by the sender.</summary>
        internal static InvoiceUploadInfo[] getInvoiceUploadInfoList()
        {
            // A single upload entry whose body is written as XML now, with version "InvoiceV2".
            return new[] { new InvoiceUploadInfo { invoiceBody = getInvoiceBodyString(), version = "InvoiceV2" } };
        }

        /// <summary>
        /// Null becomes an empty array, which keeps the non-null rule of selectedIdList.
        /// </summary>
        internal static void setSelectedIdList(long[] ids) { selectedIdList = ids ?? new long[0]; }
        internal static long[] getSelectedIdList() { return selectedIdList; }
        internal static void setReason(string text) { reason = text ?? ""; }
        internal static string getReason() { return reason; }
        internal static void setInvoiceSignatureIdWithReason(string signature) { invoiceSignatureIdWithReason = signature ?? ""; }
        internal static string getInvoiceSignatureIdWithReason() { return invoiceSignatureIdWithReason; }

        /// <summary>What is signed to revoke or decline the current invoice: its id with the reason.</summary>
        internal static ListWithReasonSignatureRequest getInvoiceIdWithReasonsList_LocalService()
        {
            // Uses the current id alone, even when several ids are selected, together with the
            // reason stored by setReason.
            return new ListWithReasonSignatureRequest { reason = reason, idList = new[] { currentInvoiceId } };
        }

        /// <summary>The picked SNT as the XML text that is signed and sent.</summary>
        internal static string getSntBodyString() { return ParsingManager.ToXml(selectedMySntInfo.Snt); }
        /// <summary>
        /// Must be set before getSntUploadInfoList, which pairs it with the body. getSntBodyString,
        /// getSntUploadInfoList and getSntIdList all read the picked SNT and throw when none is
        /// picked.
        /// </summary>
        internal static void setSntSignature(string signature) { sntSignature = signature ?? ""; }
        /// <summary>The picked SNT with its signature, to upload.</summary>
        internal static SntUploadInfo[] getSntUploadInfoList()
        {
            // The body is written again here from the picked SNT, so any change made to it after
            // signing ends up in the uploaded text.
            return new[] { new SntUploadInfo { sntBody = getSntBodyString(), signature = sntSignature } };
        }
        /// <summary>The picked SNT's id, to query.</summary>
        internal static long[] getSntIdList() { return new[] { selectedMySntInfo.sntId }; }

        #endregion

        #region Virtual warehouse stores

        /// <summary>The taxpayer's stores of the virtual warehouse; read when not yet read; null when the service fails.</summary>
        internal static TaxpayerStore[] getStores()
        {
            // Reads through refreshStores only when nothing is held, so after a failed read the
            // next call tries again.
            if (stores == null)
                refreshStores();
            return stores;
        }

        internal static void refreshStores()
        {
            ListTaxpayerStoreResponse response;
            // A failed call or a null reply leaves stores null. A reply without a list becomes an
            // empty array, which counts as read and is not asked for again.
            stores = TaxpayerStoreWebServiceOperationsFacade.getTaxpayerStoreList(out response) && response != null
                ? response.taxpayerStoreList ?? new TaxpayerStore[0] : null;
        }

        /// <summary>
        /// Puts the stores into the collection, each with the goods it holds now (the current
        /// balances of the virtual warehouse, with the SNT data kept for them in InvoiceKZBalanceInfo).
        /// </summary>
        internal static void getAllStores(TaxpayerStore[] taxpayerStores, ObservableCollection<TaxpayerStore> collection)
        {
            // A null array adds nothing to the collection.
            if (taxpayerStores == null)
                return;
            BalanceQueryCurrentStatusResponse response;
            // All balances are fetched in one call, with 0 and 1000000 passed as given, and then
            // split by store. When the call fails, every store still goes into the collection with
            // an empty product list.
            Balance[] balances = VstoreBalanceWebServiceOperationFacade.QueryCurrentStatus(out response, 0, 1000000) && response != null && response.balances != null
                ? response.balances : new Balance[0];
            foreach (TaxpayerStore store in taxpayerStores)
            {
                // A balance goes to the store whose id equals its taxpayerStoreId, and one that
                // matches no store is left out. ExtendBalance runs a database query for each
                // balance it keeps.
                store.products = balances.Where(b => b.taxpayerStoreId == store.id).Select(ExtendBalance).ToList();
                collection.Add(store);
            }
        }

        /// <summary>
        /// Copies every writable property of the Balance onto a new BalanceExtended by reflection,
        /// except TmpQuantity, which keeps the new object's value, and then adds the stored SNT
        /// data.
        /// </summary>
        private static Operations.BalanceExtended ExtendBalance(Balance balance)
        {
            var extended = new Operations.BalanceExtended();
            foreach (var prop in typeof(Balance).GetProperties())
                if (prop.CanWrite && prop.Name != "TmpQuantity")
                    prop.SetValue(extended, prop.GetValue(balance));
            // Looks up the kept row for this balance id and the session TIN and uses only the
            // first row. When there is none, the product carries just the balance data.
            var info = GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select * From InvoiceKZBalanceInfo Where BalanceID = ? AND Tin = ?", new object[] { balance.balanceId, getSessionTin() }).Tables[0];
            if (info.Rows.Count > 0)
            {
                var row = new InvoiceKZBalanceInfoRow(info.Rows[0]);
                SntProductCategory category;
                // A Category text that names no SntProductCategory member leaves the category as
                // it was.
                if (Enum.TryParse(row.Category, out category))
                    extended.category = category;
                extended.containerCapacity = row.ContainerCapacity;
                extended.containerCountInPack = row.ContainerCountInPack;
                extended.quantityInPack = row.QuantityInPack;
                extended.exciseRate = row.ExciseRate;
                extended.truOriginCode = row.TruOriginCode;
                extended.productType = row.ProductType;
                extended.datamatrix = row.Datamatrix;
                extended.whProductId = row.GoodId;
            }
            return extended;
        }

        #endregion

        #region Warehouse lookups

        internal static void RefreshPartners() { GlobalData.WHPro.partners.Load(true); }
        internal static void RefreshGoods() { GlobalData.WHPro.goods.Load(true); }
        internal static void RefreshObjects() { GlobalData.WHPro.objects.Load(true); }

        /// <summary>The good named so in the warehouse; 0 when there is none.</summary>
        internal static int getGoodIdByName(string name)
        {
            // Compares the trimmed names without regard to case, so " Cola " finds a good named
            // "COLA". The first matching row in table order wins.
            DataRow good = GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].AsEnumerable()
                .FirstOrDefault(r => string.Equals((r["Name"] as string)?.Trim(), name?.Trim(), StringComparison.OrdinalIgnoreCase));
            // 0 stands for no match; the callers test for a positive id.
            return good == null ? 0 : Convert.ToInt32(good["ID"]);
        }

        /// <summary>The good that has a profile (InvoiceKZGoodsInfo) of this name; 0 when there is none.</summary>
        internal static int getGoodIdByAlias(string name) { return InvoiceKZGoodsInfoRow.GetGoodIdByName(name); }

        /// <summary>The warehouse good of an invoice line: by a profile of its name, else by its name.</summary>
        internal static int SearchInGoods(ProductV2 product)
        {
            // A kept profile of the line's description wins; only when there is none is the
            // warehouse name itself compared.
            int goodId = getGoodIdByAlias(product.description);
            return goodId > 0 ? goodId : getGoodIdByName(product.description);
        }

        /// <summary>The good's selling price (of the price group the warehouse shows).</summary>
        internal static double GetPriceOutByGoodId(int goodId)
        {
            // goods.Good is read only after Find reports rtFind; any other result gives 0.
            return GlobalData.WHPro.goods.Find(goodId) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind ? GlobalData.WHPro.goods.Good.PriceOut : 0;
        }

        private static int GetPartnerIdByTin(string tin)
        {
            // An empty or null TIN returns 0 without a query.
            if (string.IsNullOrEmpty(tin))
                return 0;
            // The TIN is compared with the Bulstat column, and only partners not marked deleted
            // are taken. Nothing found, or DBNull, gives 0.
            object id = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select ID From Partners Where Bulstat = ? AND Deleted = 0", new object[] { tin });
            return id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
        }

        /// <summary>The warehouse partner of the invoice's other party, found by its TIN.</summary>
        internal static void FillPartner(MyInvoiceInfo2 info)
        {
            // For an inbound invoice the other party is the first seller, otherwise the first
            // customer. Only that side's validity flag is set. An empty party list gives a null
            // TIN, so the id is 0 and the flag false.
            if (info.direction == InvoiceService.InvoiceDirection.INBOUND)
            {
                info.Partner.Id = GetPartnerIdByTin(info.Invoice.sellers.FirstOrDefault()?.tin);
                info.IsValidSeller = info.Partner.Id > 0;
            }
            else
            {
                info.Partner.Id = GetPartnerIdByTin(info.Invoice.customers.FirstOrDefault()?.tin);
                info.IsValidCustomer = info.Partner.Id > 0;
            }
        }

        /// <summary>The warehouse partner of the SNT's other party, found by its TIN.</summary>
        internal static void FillPartner(MySntInfo info)
        {
            // Inbound takes the seller's TIN, any other direction the customer's, and no validity
            // flag is set for an SNT.
            info.Partner.Id = GetPartnerIdByTin(info.direction == SntDirection.INBOUND ? info.Snt.seller.tin : info.Snt.customer.tin);
        }

        /// <summary>The warehouse document the invoice is linked to (InvoiceKZDocumentsInfo).</summary>
        internal static void FillAcctNumber(MyInvoiceInfo2 info) { info.whNumber = GetLinkedWhNumber(info.registrationNumber); }
        /// <summary>The warehouse document the SNT is linked to (InvoiceKZDocumentsInfo).</summary>
        internal static void FillAcctNumber(MySntInfo info) { info.whNumber = GetLinkedWhNumber(info.registrationNumber); }

        private static string GetLinkedWhNumber(string registrationNumber)
        {
            // A null registration number is searched as "". Only non-deleted links of the session
            // TIN count, and no link gives an empty string.
            object whNumber = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select WhNumber From InvoiceKZDocumentsInfo Where RegistrationNumber = ? AND Tin = ? AND IsDeleted = 0",
                new object[] { registrationNumber ?? "", getSessionTin() });
            return whNumber == null || whNumber == DBNull.Value ? string.Empty : whNumber.ToString();
        }

        /// <summary>Whether the inbound invoice is already posted as a delivery of the warehouse.</summary>
        internal static bool IsExistInvoiceInDb(MyInvoiceInfo2 info)
        {
            // Passes 1 as the operation type, the value the delivery lists here use.
            return InvoiceKZDocumentsInfoRow.HasDocument(info.registrationNumber, 1, getSessionTin());
        }

        /// <summary>The registration object (own company) of the operator: the one it is the user of; 0 when none.</summary>
        internal static int getRegistrationOnbjectId(int operatorId)
        {
            // Finds the non-deleted Registration row whose UserID equals the operator's id.
            object id = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select ID From Registration Where UserID = ? AND Deleted = 0", new object[] { operatorId });
            return id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
        }

        /// <summary>The location the purchase (or other operation) was made in.</summary>
        internal static Models.Object GetObjectFromPurchase(string acct, int operType)
        {
            // acct goes through int.Parse, so text that is not a number throws. The returned
            // object has only its Id set, and that Id is 0 when no operation matches.
            object id = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select ObjectID From Operations Where Acct = ? AND OperType = ?", new object[] { int.Parse(acct), operType });
            return new Models.Object { Id = id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id) };
        }

        internal static ObservableCollection<Operator> getOperatorList()
        {
            if (operators == null)
            {
                operators = new ObservableCollection<Operator>();
                // Users not marked deleted, ordered by ID, with their names trimmed.
                foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select ID, Name From Users Where Deleted = 0 Order By ID", new object[0]).Tables[0].Rows)
                    operators.Add(new Operator { Id = Convert.ToInt32(row["ID"]), Name = row["Name"].ToString().Trim() });
            }
            return operators;
        }

        internal static void setOperator(Operator value) { selectedOperator = value; }
        internal static Operator getOperator() { return selectedOperator; }

        internal static ObservableCollection<PaymentType> getPaymentTypesList()
        {
            if (paymentTypes == null)
            {
                paymentTypes = new ObservableCollection<PaymentType>();
                // Every payment type, ordered by ID, with its PaymentMethod kept as a number.
                foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset("Direct Select ID, Name, PaymentMethod From PaymentTypes Order By ID", new object[0]).Tables[0].Rows)
                    paymentTypes.Add(new PaymentType { Id = Convert.ToInt32(row["ID"]), Name = row["Name"].ToString().Trim(), PaymentMethod = Convert.ToInt32(row["PaymentMethod"]) });
            }
            return paymentTypes;
        }

        internal static void setPaymentType(PaymentType value) { selectedPaymentType = value; }
        internal static PaymentType getPaymentType() { return selectedPaymentType; }

        #endregion

        #region Warehouse goods of the documents

        private static WhProduct NewWhProduct(string productName, double quantity, double priceWithTax, double priceWithoutTax, double ndsRate, double ndsAmount,
            double exciseRate, double exciseAmount, string tnvedCode, string gtinCode, int truOriginCode, string measureCode, string productId)
        {
            // Same order as SearchInGoods: a profile of the name first, then the warehouse name.
            int goodId = getGoodIdByAlias(productName);
            if (goodId == 0)
                goodId = getGoodIdByName(productName);
            // The warehouse name and selling price are filled only for a good that was found;
            // otherwise IsContained is false, the name is empty and priceOut is 0.
            return new WhProduct
            {
                productName = productName, goodId = goodId, IsContained = goodId > 0,
                whProductName = goodId > 0 && GlobalData.WHPro.goods.Find(goodId) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind ? GlobalData.WHPro.goods.Good.Name : string.Empty,
                priceOut = goodId > 0 ? GetPriceOutByGoodId(goodId) : 0,
                quantity = quantity, priceWithTax = priceWithTax, priceWithoutTax = priceWithoutTax, ndsRate = ndsRate, ndsAmount = ndsAmount,
                exciseRate = exciseRate, exciseAmount = exciseAmount, tnvedCode = tnvedCode, gtinCode = gtinCode, truOriginCode = truOriginCode,
                measureCode = measureCode, productId = productId,
            };
        }

        /// <summary>
        /// Adds the product only when the set's list does not already contain it, by the list's own
        /// equality test.
        /// </summary>
        private static void AddWhProduct<T>(SntProductSetV1<T> set, WhProduct product)
        {
            if (!set.whProducts.Contains(product))
                set.whProducts.Add(product);
        }

        /// <summary>The warehouse goods of the SNT's general goods.</summary>
        internal static void FillWhProductSet(MySntInfo info)
        {
            // Each general line gets its own warehouse product, put both on the line and into the
            // set's whProducts.
            foreach (SntProductV1 p in info.Snt.productSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                AddWhProduct(info.Snt.productSet, p.whProduct);
            }
        }

        /// <summary>The warehouse goods of the SNT's alcohol (ethanol, wine material, beer, other alcohol).</summary>
        internal static void FillAlcoholWhProductSet(MySntInfo info)
        {
            // The four alcohol groups share NewWhProduct and differ only in the extra fields each
            // copies: ethanol adds pin code, spirit percent and liters.
            foreach (SntEthanolProductV1 p in info.Snt.alcoholSet.ethanolProductSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.pinCode = p.pinCode;
                p.whProduct.spiritPercent = p.spiritPercent;
                p.whProduct.quantityInLiters = p.quantityInLiters;
                AddWhProduct(info.Snt.alcoholSet.ethanolProductSet, p.whProduct);
            }
            // Wine material adds pin code and liters.
            foreach (SntWineMaterialProductV1 p in info.Snt.alcoholSet.wineMaterialProductSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.pinCode = p.pinCode;
                p.whProduct.quantityInLiters = p.quantityInLiters;
                AddWhProduct(info.Snt.alcoholSet.wineMaterialProductSet, p.whProduct);
            }
            // Beer adds container data and its productType, which is stored as productionType like
            // the other alcohol.
            foreach (SntAlcoholBeerProductV1 p in info.Snt.alcoholSet.alcoholBeerProductSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.containerCapacity = p.containerCapacity;
                p.whProduct.containerCountInPack = p.containerCountInPack;
                p.whProduct.productionType = p.productType;
                p.whProduct.containerCount = p.containerCount;
                AddWhProduct(info.Snt.alcoholSet.alcoholBeerProductSet, p.whProduct);
            }
            // Other alcohol adds pin code, container capacity and count, production type and
            // spirit percent.
            foreach (SntAlcoholExceptBeerProductV1 p in info.Snt.alcoholSet.alcoholExceptBeerProductSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.pinCode = p.pinCode;
                p.whProduct.containerCapacity = p.containerCapacity;
                p.whProduct.productionType = p.productionType;
                p.whProduct.spiritPercent = p.spiritPercent;
                p.whProduct.containerCount = p.containerCount;
                AddWhProduct(info.Snt.alcoholSet.alcoholExceptBeerProductSet, p.whProduct);
            }
        }

        /// <summary>
        /// Oil lines add only their pin code to the common fields.
        /// </summary>
        internal static void FillOilWhProductSet(MySntInfo info)
        {
            foreach (SntOilProductV1 p in info.Snt.oilSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.pinCode = p.pinCode;
                AddWhProduct(info.Snt.oilSet, p.whProduct);
            }
        }

        /// <summary>
        /// Biofuel lines carry just the common fields.
        /// </summary>
        internal static void FillBiofuelWhProductSet(MySntInfo info)
        {
            foreach (SntBiofuelProductV1 p in info.Snt.biofuelSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                AddWhProduct(info.Snt.biofuelSet, p.whProduct);
            }
        }

        /// <summary>
        /// Tobacco lines add pin code, quantity in a pack and number of packs.
        /// </summary>
        internal static void FillTobaccoWhProductSet(MySntInfo info)
        {
            foreach (SntTobaccoProductV1 p in info.Snt.tobaccoSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.pinCode = p.pinCode;
                p.whProduct.quantityInPack = p.quantityInPack;
                p.whProduct.numberOfPacks = p.numberOfPacks;
                AddWhProduct(info.Snt.tobaccoSet, p.whProduct);
            }
        }

        /// <summary>
        /// Goods with a digital mark add their package quantity.
        /// </summary>
        internal static void FillOtherProductWithDigitalMarkWhProductSet(MySntInfo info)
        {
            foreach (SntOtherProductWithDigitalMarkV1 p in info.Snt.otherProductWithDigitalMarkSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                p.whProduct.packageQuantity = p.packageQuantity;
                AddWhProduct(info.Snt.otherProductWithDigitalMarkSet, p.whProduct);
            }
        }

        /// <summary>
        /// Export-control lines carry just the common fields.
        /// </summary>
        internal static void FillExportControWhProductSet(MySntInfo info)
        {
            foreach (SntExportControlProductV1 p in info.Snt.exportControlProductSet.products)
            {
                p.whProduct = NewWhProduct(p.productName, p.quantity, p.priceWithTax, p.priceWithoutTax, p.ndsRate, p.ndsAmount, p.exciseRate, p.exciseAmount, p.tnvedCode, p.gtinCode, p.truOriginCode, p.measureUnitCode, p.productId);
                AddWhProduct(info.Snt.exportControlProductSet, p.whProduct);
            }
        }

        /// <summary>
        /// The warehouse goods of the invoice's lines (the good each line was matched to); the
        /// line's unitCode is its TNVED code, unitNomenclature its unit of measure.
        /// </summary>
        internal static void FillWhProductSet(MyInvoiceInfo2 info)
        {
            // The list is cleared first, so running this again rebuilds the goods instead of
            // adding them twice.
            info.Invoice.productSet.whProducts.Clear();
            foreach (ProductV2 p in info.Invoice.productSet.products)
            {
                double quantity;
                // The quantity is text and is read with the invariant culture. "1.5" gives 1.5,
                // while "1,5" fails to parse (thousand separators are not allowed here) and leaves
                // 0.
                double.TryParse(p.quantity, NumberStyles.Float, CultureInfo.InvariantCulture, out quantity);
                // Takes the good already matched on the line (GoodId, IsContained, priceOut)
                // instead of searching again.
                info.Invoice.productSet.whProducts.Add(new WhProduct
                {
                    productName = p.description, goodId = p.GoodId, IsContained = p.IsContained, priceOut = p.priceOut,
                    whProductName = p.GoodId > 0 && GlobalData.WHPro.goods.Find(p.GoodId) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind ? GlobalData.WHPro.goods.Good.Name : string.Empty,
                    quantity = quantity, priceWithTax = p.priceWithTax, priceWithoutTax = p.priceWithoutTax, ndsRate = p.ndsRate, ndsAmount = p.ndsAmount,
                    exciseRate = p.exciseRate, exciseAmount = p.exciseAmount, tnvedCode = p.unitCode, measureCode = p.unitNomenclature,
                    kpvedCode = p.kpvedCode, truOriginCode = p.truOriginCode, tnvedProductName = p.tnvedName, containerCapacity = p.ContainerCapacity,
                    declarationNumberForSnt = p.productDeclaration, productNumberInDeclaration = p.productNumberInDeclaration, productNumberInSnt = p.productNumberInSnt,
                });
            }
        }

        #endregion

        #region Writes to the warehouse

        /// <summary>The picked SNT is recorded as the document of the warehouse operation.</summary>
        internal static void AddInvoiceKZDocumentsInfo(string whNumber, int operType)
        {
            // Needs a picked SNT, and whNumber must be numeric because it goes through int.Parse.
            MySntInfo snt = selectedMySntInfo;
            // FIXED_SNT and RETURNED_SNT set their two flags; the other flags are false, and the
            // link is stamped with the current time and the session TIN.
            InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, operType, int.Parse(whNumber), snt.sntId.ToString(),
                snt.registrationNumber, snt.Snt.number, snt.Snt.sntType == SntType.FIXED_SNT, false, false, snt.Snt.sntType == SntType.RETURNED_SNT,
                false, DateTime.Now, getSessionTin(), false));
        }

        internal static void ClearDefaultGoodsInfo(int goodId) { InvoiceKZGoodsInfoRow.CleadDefaultByGoodId(goodId); }

        /// <summary>Whether a profile of this name and container capacity is kept.</summary>
        internal static bool HasGoodsInfo(string name, double containerCapacity)
        {
            // A profile is keyed by name and container capacity together, so "Beer" at 0.5 and
            // "Beer" at 1.0 are two profiles. The capacity must match exactly.
            return Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select COUNT(*) From InvoiceKZGoodsInfo Where Name = ? AND ContainerCapacity = ? AND IsDeleted = 0",
                new object[] { name ?? "", containerCapacity })) > 0;
        }

        /// <summary>Writes the document's data over the profile of this name and container capacity.</summary>
        internal static void UpInvoiceKZGoodsInfo(string name, int goodId, double containerCapacity, string tnvedCode, string kpvedCode, string gtin,
            double exciseRate, string pinCode, int truOriginCode, string tnvedName, double spiritPercent, string productType, double containerCountInPack,
            double quantityInPack, string datamatrix, string measureUnitCode, SntProductCategory category)
        {
            // Changes every non-deleted row of that name and capacity but never the key itself.
            // Null texts are written as "", and the category as its member name.
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Update InvoiceKZGoodsInfo Set GoodID = ?, Category = ?, TnvedCode = ?, KpvedCode = ?, Gtin = ?, MeasureUnitCode = ?, ExciseRate = ?, " +
                "PinCode = ?, TruOriginCode = ?, TnvedName = ?, SpiritPercent = ?, ProductType = ?, ContainerCountInPack = ?, QuantityInPack = ?, Datamatrix = ? " +
                "Where Name = ? AND ContainerCapacity = ? AND IsDeleted = 0",
                new object[] { goodId, category.ToString(), tnvedCode ?? "", kpvedCode ?? "", gtin ?? "", measureUnitCode ?? "", exciseRate, pinCode ?? "", truOriginCode,
                    tnvedName ?? "", spiritPercent, productType ?? "", containerCountInPack, quantityInPack, datamatrix ?? "", name ?? "", containerCapacity });
        }

        /// <summary>Keeps a new profile of the good with the document's data.</summary>
        internal static void AddInvoiceKZGoodsInfo(string name, int goodId, double containerCapacity, string tnvedCode, string kpvedCode, string gtin,
            double exciseRate, string pinCode, int truOriginCode, string tnvedName, double spiritPercent, string productType, double containerCountInPack,
            double quantityInPack, string datamatrix, string measureUnitCode, SntProductCategory category, int isDefault, int isIgnored, int isVS)
        {
            // Id 0 is passed for the new row. Null texts become "", and the default, ignored and
            // VS flags go in as the integers given.
            InvoiceKZGoodsInfoRow.InsertGoodsInfoRow(new InvoiceKZGoodsInfoRow(0, name ?? "", goodId, category.ToString(), containerCapacity, tnvedCode ?? "", kpvedCode ?? "",
                gtin ?? "", measureUnitCode ?? "", exciseRate, pinCode ?? "", truOriginCode, tnvedName ?? "", spiritPercent, productType ?? "", containerCountInPack,
                quantityInPack, isDefault, isIgnored, 0, datamatrix ?? "", isVS));
        }

        /// <summary>
        /// Balance data is keyed by balance id and TIN, the same key UpBalanceInfo and
        /// AddBalanceInfo use.
        /// </summary>
        internal static bool HasBalanceInfo(long balanceId, string tin)
        {
            return Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select COUNT(*) From InvoiceKZBalanceInfo Where BalanceID = ? AND Tin = ?",
                new object[] { balanceId, tin ?? "" })) > 0;
        }

        internal static void UpBalanceInfo(long balanceId, int goodId, double containerCapacity, SntProductCategory category, int truOriginCode, string tin,
            double exciseRate, string productType, double containerCountInPack, double quantityInPack, string datamatrix)
        {
            // Updates every row with that balance id and TIN.
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Update InvoiceKZBalanceInfo Set GoodID = ?, ContainerCapacity = ?, Category = ?, TruOriginCode = ?, ExciseRate = ?, " +
                "ProductType = ?, ContainerCountInPack = ?, QuantityInPack = ?, Datamatrix = ? Where BalanceID = ? AND Tin = ?",
                new object[] { goodId, containerCapacity, category.ToString(), truOriginCode, exciseRate, productType ?? "", containerCountInPack, quantityInPack,
                    datamatrix ?? "", balanceId, tin ?? "" });
        }

        internal static void AddBalanceInfo(long balanceId, int goodId, double containerCapacity, SntProductCategory category, int truOriginCode, string tin,
            double exciseRate, string productType, double containerCountInPack, double quantityInPack, string datamatrix)
        {
            // Inserts without checking for an existing row; HasBalanceInfo tells whether the key
            // is already there.
            GlobalData.WHPro.dbApp.ExecuteNonQuery("Direct Insert Into InvoiceKZBalanceInfo (BalanceID, GoodID, Category, ContainerCapacity, ExciseRate, TruOriginCode, " +
                "ProductType, ContainerCountInPack, QuantityInPack, Tin, Datamatrix) Values (?,?,?,?,?,?,?,?,?,?,?)",
                new object[] { balanceId, goodId, category.ToString(), containerCapacity, exciseRate, truOriginCode, productType ?? "", containerCountInPack,
                    quantityInPack, tin ?? "", datamatrix ?? "" });
        }

        /// <summary>The invoice's seller becomes a partner of the warehouse; its new ID (0 when not added).</summary>
        internal static int AddSupplierToDB(MyInvoiceInfo2 info)
        {
            // Only the first seller is added; with none, nothing is written and the result is 0.
            SellerV2 seller = info.Invoice.sellers.FirstOrDefault();
            if (seller == null)
                return 0;
            Telbebex.Nomenclatures.Partners partners = GlobalData.WHPro.partners;
            // The seller's TIN goes into Bulstat, the column GetPartnerIdByTin searches. Null name
            // and address become "", and the partner goes into group 1.
            partners.Partner = new CommonModule.TPartner { Company = seller.name ?? "", DisplayCompany = seller.name ?? "", Address = seller.address ?? "",
                DisplayAddress = seller.address ?? "", Bulstat = seller.tin ?? "", GroupID = 1 };
            return partners.Add() ? partners.Partner.ID : 0;
        }

        /// <summary>The invoice's line becomes a good of the warehouse (in the VAT group of its rate), which it is then linked to.</summary>
        internal static bool AddProductToDB(WhProduct product)
        {
            Telbebex.Nomenclatures.Goods goods = GlobalData.WHPro.goods;
            string measure;
            // The unit name comes from measureCodes; an unknown or null code leaves Measure1
            // empty.
            measureCodes.TryGetValue(product.measureCode ?? "", out measure);
            // Picks the VAT group whose VATValue equals the line's rate, and group 1 when there is
            // none.
            object vatGroup = GlobalData.WHPro.dbApp.ExecuteScalar("Direct Select ID From VATGroups Where VATValue = ?", new object[] { product.ndsRate });
            // The code is the highest code plus one, so with a highest code of 1041 the good gets
            // "1042". PriceIn is the unit price without tax: 240 for 12 units gives 20, and a
            // quantity of 0 gives 0.
            goods.Good = new CommonModule.TGood
            {
                Code = (goods.GetMaxCode() + 1).ToString(), Name = product.productName, DisplayName = product.productName, Measure1 = measure ?? "",
                PriceIn = product.quantity > 0 ? product.priceWithoutTax / product.quantity : 0, PriceOut1 = product.priceOut, GroupID = 1,
                VATGroupID = vatGroup == null || vatGroup == DBNull.Value ? 1 : Convert.ToInt32(vatGroup),
            };
            // Only when the add succeeds are the new id and name written back to the product.
            if (!goods.Add())
                return false;
            product.goodId = goods.Good.ID;
            product.whProductName = goods.Good.Name;
            return true;
        }

        /// <summary>
        /// Posts the inbound invoice as a delivery of the warehouse: its goods from its partner into
        /// its location on operDate, by the chosen operator, paid by the chosen payment type on payDate.
        /// </summary>
        internal static bool AddDeliveryToDB(MyInvoiceInfo2 info, DateTime? operDate, DateTime? payDate)
        {
            try
            {
                var delivery = new TelbebexUtilityCenter.Operations.DeliveryOperation(GlobalData.WHPro);
                Telbebex.Operations.operations operation = delivery.baseOperation;
                // The chosen operator is used only when it has a positive id; otherwise the
                // operation keeps its own.
                if (selectedOperator != null && selectedOperator.Id > 0)
                    operation.OperatorID = selectedOperator.Id;
                // Partner and location are passed by id alone.
                delivery.Init(new CommonModule.TPartner { ID = info.Partner.Id }, new CommonModule.TObject { ID = info.Object.Id });
                // Without an operation date the delivery is dated today, and its note holds the
                // invoice's registration number.
                delivery.DocDate = operDate ?? DateTime.Today;
                delivery.Note = info.registrationNumber;
                // Only lines that are matched, not ignored and have a good id are posted, each at
                // its unit price without tax: 300 for 4 units gives 75.
                foreach (WhProduct product in info.Invoice.productSet.whProducts.Where(p => p.IsContained && !p.IsIgnored && p.goodId > 0))
                    delivery.AddByID(product.goodId, product.quantity, product.quantity > 0 ? product.priceWithoutTax / product.quantity : 0);
                // Validation runs before the document number is taken, and a failure shows its
                // reason with nothing saved.
                if (!operation.Validate())
                {
                    ShowMessage(operation.InvalidData.Message);
                    return false;
                }
                // The expected next document number is what the payment is tied to.
                int acct = (int)operation.GetSupposedNextAcct();
                // A payment is added only when the operation's options call for one. It covers the
                // whole SumToPay, by the chosen payment type or cash, and is dated payDate or
                // today.
                if (operation.Options.HasPayment)
                {
                    operation.InitPayment(true, acct);
                    operation.Payment.PaymentTable.Rows[0]["Qtty"] = operation.SumToPay;
                    operation.Payment.PaymentTable.Rows[0]["Type"] = selectedPaymentType != null && selectedPaymentType.Id > 0 ? selectedPaymentType.Id : (int)CommonModule.TPaymentType.Cash;
                    operation.Payment.PaymentTable.Rows[0]["Date"] = payDate ?? DateTime.Today;
                }
                // When saving fails, false is returned here without a message of its own.
                if (!operation.Save(true))
                    return false;
                // The link is written only after a successful save, as operation type 1 under the
                // saved document number. Its fixed and additional flags follow the invoice type,
                // and IsOnSnt is carried over.
                InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, 1, operation.DocNumber, info.invoiceId.ToString(), info.registrationNumber,
                    info.Invoice.num, info.Invoice.invoiceType == InvoiceType.FIXED_INVOICE, info.Invoice.invoiceType == InvoiceType.ADDITIONAL_INVOICE, false, false, false,
                    DateTime.Now, getSessionTin(), info.IsOnSnt));
                info.whNumber = operation.DocNumber.ToString();
                return true;
            }
            catch (Exception e)
            {
                // Any exception on the way is logged as well as shown, and nothing after it runs.
                WriteLog(e.Message);
                ShowMessage(e.Message);
                return false;
            }
        }

        /// <summary>The invoice of the older editor is the one of this warehouse sale from now on.</summary>
        internal static bool AdaptSaleFromInvoice(MyInvoiceInfo invoice, MyInvoiceInfo sale) { return Adapt(invoice, sale, 2); }
        /// <summary>The invoice of the older editor is the one of this warehouse delivery from now on.</summary>
        internal static bool AdaptDeliveryFromInvoice(MyInvoiceInfo invoice, MyInvoiceInfo delivery) { return Adapt(invoice, delivery, 1); }

        /// <summary>
        /// Shared by sales (type 2) and deliveries (type 1). Either argument being null gives false
        /// and writes nothing.
        /// </summary>
        private static bool Adapt(MyInvoiceInfo invoice, MyInvoiceInfo operation, int operType)
        {
            if (invoice == null || operation == null)
                return false;
            // The link carries the older invoice's number but neither an invoice id nor a
            // registration number. turnoverNum goes through int.Parse.
            InvoiceKZDocumentsInfoRow.InsertDocumentsInfoRow(new InvoiceKZDocumentsInfoRow(0, operType, int.Parse(operation.turnoverNum), string.Empty, string.Empty,
                invoice.invoice.num, false, false, false, false, false, DateTime.Now, getSessionTin(), false));
            // After the link is written, the invoice takes the operation's number, partner and
            // location.
            invoice.turnoverNum = operation.turnoverNum;
            invoice.myPartner = operation.myPartner;
            invoice.myObject = operation.myObject;
            return true;
        }

        #endregion

        #region Lists of warehouse operations

        private static List<MyOperationInfo> GetOperations(Criteria criteria, int operType)
        {
            // Each document number of the given type between the criteria's dates becomes a
            // MyOperationInfo of that type.
            return OperationRow.GetAcctsByDates(criteria.dateFrom, criteria.dateTo, operType).Select(acct => new MyOperationInfo(acct, operType)).ToList();
        }

        private static MyInvoiceInfo ToInvoiceInfo(MyOperationInfo operation)
        {
            // Every operation shows as a DRAFT invoice. Type 1 is INBOUND and any other type
            // OUTBOUND, and the document number serves as the invoice number.
            var info = new MyInvoiceInfo { turnoverNum = operation.Acct.ToString(), invoiceStatus = InvoiceService.InvoiceStatus.DRAFT,
                direction = operation.OperType == 1 ? InvoiceService.InvoiceDirection.INBOUND : InvoiceService.InvoiceDirection.OUTBOUND };
            info.myPartner.Id = operation.PartnerRow.Id;
            info.myObject.Id = operation.ObjectRow.Id;
            info.invoice.num = operation.Acct.ToString();
            info.invoice.date = operation.Date.ToString("dd.MM.yyyy");
            info.invoice.productSet.totalPriceWithTax = operation.TotalAmount;
            // The partner's company fills the seller for a delivery and the customer for a sale.
            if (operation.OperType == 1)
                info.seller = operation.PartnerRow.Company;
            else
                info.customer = operation.PartnerRow.Company;
            return info;
        }

        /// <summary>
        /// The date is written as day.month.four-digit year, the same format ToInvoiceInfo uses.
        /// </summary>
        private static Delivery ToDelivery(MyOperationInfo operation)
        {
            return new Delivery { acctId = operation.Acct.ToString(), turnoverDate = operation.Date.ToString("dd.MM.yyyy"), partnerName = operation.PartnerRow.Company,
                objectName = operation.ObjectRow.Name, totalPrice = operation.TotalAmount };
        }

        /// <summary>
        /// Linked means InvoiceKZDocumentsInfo has a row for this document number, type and session
        /// TIN.
        /// </summary>
        private static bool IsLinked(MyOperationInfo operation) { return InvoiceKZDocumentsInfoRow.HasDocument(operation.Acct, operation.OperType, getSessionTin()); }

        /// <summary>The deliveries of the period.</summary>
        internal static ObservableCollection<MyInvoiceInfo> GetDeliveriesInfoList(Criteria criteria)
        {
            // Every delivery (type 1) of the period, linked or not.
            return new ObservableCollection<MyInvoiceInfo>(GetOperations(criteria, 1).Select(ToInvoiceInfo));
        }

        /// <summary>The deliveries of the period that already have their document.</summary>
        internal static ObservableCollection<MyInvoiceInfo> GetUninvoicedAdaptedDeliveriesInfoList(Criteria criteria)
        {
            // Same period query, kept only when a link exists.
            return new ObservableCollection<MyInvoiceInfo>(GetOperations(criteria, 1).Where(IsLinked).Select(ToInvoiceInfo));
        }

        /// <summary>The deliveries of the period without a document.</summary>
        internal static ObservableCollection<MyInvoiceInfo> GetUnadpatedDeliveriesInfoList(Criteria criteria)
        {
            // The complement of the list above: deliveries with no link row.
            return new ObservableCollection<MyInvoiceInfo>(GetOperations(criteria, 1).Where(o => !IsLinked(o)).Select(ToInvoiceInfo));
        }

        /// <summary>The sales of the period that already have their document.</summary>
        internal static ObservableCollection<MyInvoiceInfo> GetUninvoicedSalesInfoList(Criteria criteria)
        {
            // Sales use type 2 and the same link test.
            return new ObservableCollection<MyInvoiceInfo>(GetOperations(criteria, 2).Where(IsLinked).Select(ToInvoiceInfo));
        }

        /// <summary>The sales of the period without a document.</summary>
        internal static ObservableCollection<MyInvoiceInfo> GetUnadpatedSalesInfoList(Criteria criteria)
        {
            // Sales of the period with no link row.
            return new ObservableCollection<MyInvoiceInfo>(GetOperations(criteria, 2).Where(o => !IsLinked(o)).Select(ToInvoiceInfo));
        }

        /// <summary>The sales of the period without an SNT or ESF.</summary>
        internal static ObservableCollection<Delivery> GetSaleWithoutSntInfoList(Criteria criteria)
        {
            // The SntNumber test counts both null and empty as missing.
            return new ObservableCollection<Delivery>(GetOperations(criteria, 2).Where(o => string.IsNullOrEmpty(o.SntNumber)).Select(ToDelivery));
        }

        /// <summary>The deliveries of the period without an SNT or ESF.</summary>
        internal static ObservableCollection<Delivery> GetDeliveryWithoutSntInfoList(Criteria criteria)
        {
            // Same test, for deliveries.
            return new ObservableCollection<Delivery>(GetOperations(criteria, 1).Where(o => string.IsNullOrEmpty(o.SntNumber)).Select(ToDelivery));
        }

        #endregion

        #region SNT drafts

        private static string DraftsFolder
        {
            // Under the application data path, in InvoiceKZ\SntDrafts.
            get { return Path.Combine(CommonModule.GetApplicationDataPath(), "InvoiceKZ", "SntDrafts"); }
        }

        private static string DraftFile(string number)
        {
            // Characters not allowed in file names are dropped, so number "12/34" is kept in
            // "1234.xml". Two numbers that differ only in such characters share one file.
            return Path.Combine(DraftsFolder, string.Concat(number.Split(Path.GetInvalidFileNameChars())) + ".xml");
        }

        /// <summary>Keeps the SNT as a draft under its number (a draft of the same number is replaced).</summary>
        internal static void SaveSntDraft(MySntInfo info)
        {
            // CreateDirectory does nothing when the folder exists, and StreamWriter overwrites an
            // existing file.
            Directory.CreateDirectory(DraftsFolder);
            using (var writer = new StreamWriter(DraftFile(info.Snt.number)))
                new XmlSerializer(typeof(SntDraft)).Serialize(writer, new SntDraft { whNumber = info.whNumber, partnerId = info.Partner.Id, objectId = info.Object.Id, snt = info.Snt });
        }

        /// <summary>The SNT drafts kept, as new outbound SNTs.</summary>
        internal static List<MySntInfo> LoadSntDrafts()
        {
            var drafts = new List<MySntInfo>();
            if (!Directory.Exists(DraftsFolder))
                return drafts;
            // Files are read in path order, which is the text order of the SNT numbers.
            foreach (string file in Directory.GetFiles(DraftsFolder, "*.xml").OrderBy(f => f))
            {
                SntDraft draft;
                using (var reader = new StreamReader(file))
                    draft = (SntDraft)new XmlSerializer(typeof(SntDraft)).Deserialize(reader);
                // Every draft comes back as a new outbound SNT in DRAFT status, with its kept
                // number, partner and location.
                var info = new MySntInfo(draft.snt) { whNumber = draft.whNumber, status = SntStatus.DRAFT, direction = SntDirection.OUTBOUND, IsNewSnt = true };
                info.Partner.Id = draft.partnerId;
                info.Object.Id = draft.objectId;
                // The total adds the totals with tax of all ten product sets, so every set must be
                // present in the stored SNT.
                info.totalSum = draft.snt.productSet.totalPriceWithTax + draft.snt.alcoholSet.ethanolProductSet.totalPriceWithTax +
                    draft.snt.alcoholSet.wineMaterialProductSet.totalPriceWithTax + draft.snt.alcoholSet.alcoholBeerProductSet.totalPriceWithTax +
                    draft.snt.alcoholSet.alcoholExceptBeerProductSet.totalPriceWithTax + draft.snt.oilSet.totalPriceWithTax + draft.snt.biofuelSet.totalPriceWithTax +
                    draft.snt.tobaccoSet.totalPriceWithTax + draft.snt.otherProductWithDigitalMarkSet.totalPriceWithTax + draft.snt.exportControlProductSet.totalPriceWithTax;
                drafts.Add(info);
            }
            return drafts;
        }

        /// <summary>Removes the draft of this number.</summary>
        internal static void RemoveSntDraft(string number)
        {
            // The file goes first, then every list entry whose SNT number equals the given one
            // exactly.
            File.Delete(DraftFile(number));
            draftSntList.RemoveAll(d => d.Snt.number == number);
        }

        #endregion

        #region Running, messages, log

        /// <summary>
        /// Runs the work with its arguments on its own thread until it ends or the load is
        /// cancelled; when cancelled, args stay as they were.
        /// </summary>
        internal static void ExecuteWithCancelation(ref object[] args, ArgsHandler work, CancellationTokenSource cancelTokenSource)
        {
            // The work runs on a shallow copy of the array. Replacing elements stays hidden from
            // the caller until the work finishes, but changes made inside objects in the array are
            // seen at once.
            object[] workArgs = (object[])args.Clone();
            Task task = Task.Factory.StartNew(() => work(ref workArgs));
            try
            {
                // Wait throws OperationCanceledException when the token is cancelled. An exception
                // from the work itself comes out as an AggregateException, which is not caught
                // here.
                task.Wait(cancelTokenSource.Token);
                args = workArgs;
            }
            catch (OperationCanceledException)
            {
                // A cancellation is only logged; the caller is not told of it by any other means.
                WriteLog("Cancelled");
            }
        }

        /// <summary>The workers' culture: the named one with the decimal point of the services' documents (an ESF line's quantity is text).</summary>
        internal static CultureInfo SetUICulture(string name) { CultureInfo culture = new CultureInfo(name); culture.NumberFormat.NumberDecimalSeparator = "."; return culture; }

        /// <summary>A window that has loaded comes to the front.</summary>
        internal static void OnWindowLoaded(object sender, RoutedEventArgs e)
        {
            (sender as Window)?.Activate();
        }

        /// <summary>
        /// The caption is the server's text, or "Invoice Kazakhstan" while no server is set.
        /// </summary>
        internal static void ShowMessage(string message)
        {
            MessageBox.Show(message, server?.ToString() ?? "Invoice Kazakhstan");
        }

        internal static void WriteLog(string message)
        {
            // Messages are logged under the running server object.
            Logger.RegisterMessage(server, message);
        }

        #endregion
    }
}
