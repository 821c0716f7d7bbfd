/*
 * Adds two commands to the invoice manager view model that turn one document into another on a
 * background task. The first loads the selected SNT's product sets and partner if needed and
 * queries that SNT by id through the web service facade. On success it copies ten product groups,
 * the parties and the contract terms into a new draft outbound invoice, publishes it as the
 * session's selected invoice and opens an invoice view model on it. The second builds an SNT from
 * the selected sale through a cancellable facade call and opens an SNT view model on the result.
 * Both use IsLoading as a busy flag that blocks re-entry, and each run replaces the shared
 * cancelTokenSource/token pair.
 */
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using TelbebexUtilityCenter.Managers;
using Operations;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// Builds a draft outbound invoice from the selected SNT; it can execute only while
        /// SelectedSnt is not null.
        /// </summary>
        public RelayCommand CreateInvoiceOnSntCommand2
        {
            get
            {
                // The ?? with assignment creates the RelayCommand on the first get and returns
                // that cached instance on later gets.
                return createInvoiceOnSntCommand2 ?? (createInvoiceOnSntCommand2 = new RelayCommand(obj =>
                {
                    // IsLoading acts as the busy flag: while a build is running, further
                    // executions return at once, so two invoices are not built from one click
                    // sequence.
                    if (!IsLoading)
                    {

                        // The canExecute predicate already checks the property, but Execute can be
                        // called directly, so the field is checked again here.
                        if (selectedSnt != null)
                        {
                            // The detail fill runs on the calling thread before the task starts,
                            // and at most once per SNT object because of the flag set below. The
                            // loops in the task read the SNT's product sets, consignee, contract
                            // and partner data, so these calls must come first.
                            if (!selectedSnt.IsDetalized)
                            {
                                // The fill calls cover the plain, alcohol, oil, biofuel, tobacco,
                                // digital-mark and export-control sets and the partner. Each later
                                // loop or field copy reads the matching part of Snt.
                                SessionDataManagerFacade.FillWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillAlcoholWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillOilWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillBiofuelWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillTobaccoWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillOtherProductWithDigitalMarkWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillExportControWhProductSet(selectedSnt);
                                SessionDataManagerFacade.FillPartner(selectedSnt);
                                // Marking the SNT as detailed makes the next run for the same SNT
                                // skip all eight fill calls and use what is already loaded.
                                selectedSnt.IsDetalized = true;

                            }
                            // IsLoading is set before the task starts and cleared on each exit
                            // path inside the task: after the view model is opened, when the query
                            // fails, or in the fault continuation.
                            IsLoading = true;
                            LoadMsg = "Формирование ..";
                            // A fresh source replaces the previous run's source. The token passed
                            // to StartNew only stops the task from starting if it is cancelled
                            // before being scheduled; the body itself never checks it.
                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;
                            // Clearing the session's selected invoice first means that, while the
                            // build runs or if it fails, nothing still points at an earlier
                            // invoice.
                            SessionDataManagerFacade.setSelectedMyInvoiceInfo(null);
                          
                          // The whole build runs on a thread-pool task. Any exception thrown
                          // inside it faults the task and is handled by the OnlyOnFaulted
                          // continuation attached below.
                          Task.Factory.StartNew(() =>
                             {

                                 // Only this worker thread's culture is replaced, with whatever
                                 // SetUICulture returns for "bg-BG". Formatting and parsing done
                                 // later on this thread follow it, while the UI thread keeps its
                                 // own culture.
                                 System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");




                                 // SelectedSnt is read when the task runs, not when the command
                                 // fired. The query takes an array of ids, here holding that one
                                 // id.
                                 long[] query_arr2 = { SelectedSnt.sntId };

                                 SntWebService.QuerySntResponse res1 = null;



                                 // Only the returned flag decides whether the invoice is built.
                                 // The invoice fields below are copied from the SNT already held
                                 // in selectedSnt, not from res1.
                                 bool isSuccessfull = SntWebServiceOperationFacade.QuerySntById(out res1, query_arr2);
                                 {


                                     // When the query reports failure, no invoice is built and the
                                     // else branch only clears the busy flag.
                                     if (isSuccessfull)
                                     {
                                         {
                                             // Create invoice on snt
                                             var _mInfo = selectedSnt;

                                             // The new info is marked as an SNT-based draft in the
                                             // outbound direction. It gets the invoice, totals and
                                             // ids below before being published.
                                             MyInvoiceInfo2 newMinfo = new MyInvoiceInfo2();


                                             newMinfo.IsOnSnt = true;
                                             newMinfo.invoiceStatus = InvoiceService.InvoiceStatus.DRAFT;

                                             newMinfo.direction = InvoiceDirection.OUTBOUND;



                                             // productSet is created explicitly, and whp_lst is
                                             // taken from it so that every loop appends to the
                                             // same list.
                                             InvoiceV2 invoice = new InvoiceV2();
                                             invoice.productSet = new ProductSetV2();
                                             ProductSetV2 productSetV1 = invoice.productSet;
                                             var whp_lst = productSetV1.whProducts;


                                             // Each of the ten loops below maps one SNT product
                                             // group onto WhProduct rows with the same flags (not
                                             // ignored, IsVS, IsContained) and the same price, VAT
                                             // and excise fields. The loops differ only in which
                                             // field supplies quantity and whether measureCode
                                             // comes from the item or is a fixed code.
                                             foreach (var item in _mInfo.Snt.productSet.products)
                                             {
                                                 // productNumberInSnt joins "1/" with the item's own
                                                 // number; for example, productNumber 3 gives "1/3".
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.quantity,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };

                                                 // Each row is added to the list first and then
                                                 // checked with CheckIsFullRequiredData. The same
                                                 // order is kept in every loop.
                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();

                                             }

                                             // Ethanol rows take their quantity from
                                             // quantityInLiters and always use the fixed measure
                                             // code "112" instead of a code from the item.
                                             foreach (var item in _mInfo.Snt.alcoholSet.ethanolProductSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.quantityInLiters,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = "112",
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }



                                             // Wine-material rows follow the ethanol mapping:
                                             // quantity from quantityInLiters and the fixed
                                             // measure code "112".
                                             foreach (var item in _mInfo.Snt.alcoholSet.wineMaterialProductSet.products)
                                             {

                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.quantityInLiters,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = "112",
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }


                                             // Beer rows count containers, so quantity is
                                             // containerCount, while the measure code is taken
                                             // from the item.
                                             foreach (var item in _mInfo.Snt.alcoholSet.alcoholBeerProductSet.products)
                                             {

                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.containerCount,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }


                                             // Spirits other than beer also use containerCount as
                                             // quantity but always get the fixed measure code
                                             // "868".
                                             foreach (var item in _mInfo.Snt.alcoholSet.alcoholExceptBeerProductSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.containerCount,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = "868",
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }

                                             // Oil rows copy quantity and the item's measure code
                                             // directly.
                                             foreach (var item in _mInfo.Snt.oilSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = (item.quantity),

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }

                                             // Biofuel rows use the same field mapping as oil.
                                             foreach (var item in _mInfo.Snt.biofuelSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.quantity,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }


                                             // Tobacco rows use numberOfPacks as quantity with the
                                             // item's own measure code.
                                             foreach (var item in _mInfo.Snt.tobaccoSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.numberOfPacks,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }

                                             // Digital-mark rows use packageQuantity as quantity
                                             // and always the fixed measure code "796".
                                             foreach (var item in _mInfo.Snt.otherProductWithDigitalMarkSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.packageQuantity,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = "796",
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }

                                             // Export-control rows copy quantity and the item's
                                             // measure code directly, like the plain product set.
                                             foreach (var item in _mInfo.Snt.exportControlProductSet.products)
                                             {
                                                 WhProduct whp1 = new WhProduct
                                                 {
                                                     IsIgnored = false,
                                                     IsVS = true,
                                                     whProductName = item.productName,
                                                     quantity = item.quantity,

                                                     priceOut = item.price,
                                                     priceWithTax = item.priceWithTax,
                                                     priceWithoutTax = item.priceWithoutTax,
                                                     ndsRate = item.ndsRate,
                                                     ndsAmount = item.ndsAmount,
                                                     IsContained = true,

                                                     measureCode = item.measureUnitCode,
                                                     truOriginCode = item.truOriginCode,
                                                     tnvedCode = item.tnvedCode,
                                                     productName = item.productName,
                                                     productId = item.productId,
                                                     exciseRate = item.exciseRate,
                                                     exciseAmount = item.exciseAmount,
                                                     productNumberInSnt = "1/" + item.productNumber
                                                 };


                                                 whp_lst.Add(whp1);
                                                 whp1.CheckIsFullRequiredData();
                                             }


                                             // The date is today's local date in day.month.year
                                             // form; for example, 5 March 2024 becomes
                                             // "05.03.2024".
                                             invoice.date = DateTime.Now.ToString("dd.MM.yyyy");
                                             invoice.invoiceType = InvoiceKazakhstan.ENUMs.InvoiceType.ORDINARY_INVOICE;
                                             // The invoice number is the SNT number with "11"
                                             // appended as text; for example, "12345" becomes
                                             // "1234511".
                                             invoice.num = _mInfo.Snt.number + "11";

                                             // The turnover date is the SNT shipping date, while
                                             // the invoice date above is the creation day.
                                             invoice.turnoverDate = _mInfo.Snt.shippingDate;



                                             // A new consignee object is attached before its
                                             // fields are filled, so the invoice and con refer to
                                             // the same instance.
                                             ConsigneeV2 con = new ConsigneeV2();
                                             invoice.consignee = con;

                                             con.countryCode = _mInfo.Snt.consignee.countryCode;


                                             con.name = _mInfo.Snt.consignee.name;


                                             con.tin = _mInfo.Snt.consignee.tin;

                                             // Only the consignor's name and TIN are copied.
                                             Consignor consignor = new Consignor();
                                             invoice.consignor = consignor;
                                             consignor.name = _mInfo.Snt.consignor.name;
                                             consignor.tin = _mInfo.Snt.consignor.tin;

                                             // This indexes the first customer without creating
                                             // one, so InvoiceV2 must already hold at least one
                                             // customer. If it does not, the throw faults the task
                                             // and reaches the logging continuation.
                                             invoice.customers[0].address = _mInfo.Snt.customer.actualAddress;

                                             invoice.customers[0].countryCode = _mInfo.Snt.customer.countryCode;
                                             invoice.customers[0].name = _mInfo.Snt.customer.name;


                                             invoice.customers[0].tin = _mInfo.Snt.customer.tin;
                                             // The delivery document takes its date from the SNT
                                             // and its number from the registration number of the
                                             // selectedSnt wrapper, not from Snt.number.
                                             invoice.deliveryDocDate = _mInfo.Snt.date;

                                             invoice.deliveryDocNum = _mInfo.registrationNumber;
                                             // The delivery term is attached first and then filled
                                             // with the contract flag, number, date, delivery
                                             // condition and payment term from the SNT contract.
                                             DeliveryTermV2 delivX = new DeliveryTermV2();
                                             invoice.deliveryTerm = delivX;

                                             delivX.hasContract = _mInfo.Snt.contract.isContract;

                                             delivX.contractNum = _mInfo.Snt.contract.number;

                                             delivX.contractDate = _mInfo.Snt.contract.date;

                                             delivX.deliveryConditionCode = _mInfo.Snt.contract.deliveryCondition;

                                             delivX.term = _mInfo.Snt.contract.termOfContractPayment;
                                            

                                             // The currency code and rate go onto the product set,
                                             // which is then ready for RecalcWhAmounts further
                                             // down.
                                             productSetV1.currencyCode = _mInfo.Snt.currencyCode;

                                             // The SNT rate is converted to a nullable float to
                                             // match the product set's field.
                                             productSetV1.currencyRate = (float?)_mInfo.Snt.currencyRate;

                                             newMinfo.Invoice = invoice;

                                             {
                                                 SellerV2 sName = new SellerV2();


                                                 // Like customers[0], sellers[0] must already exist
                                                 // on the new invoice. Address, name and TIN come
                                                 // from the SNT seller.
                                                 invoice.sellers[0].address = _mInfo.Snt.seller.actualAddress;
                                                 invoice.sellers[0].name = _mInfo.Snt.seller.name;
                                                 invoice.sellers[0].tin = _mInfo.Snt.seller.tin;


                                                 // Semicolons at either end of the retail user name
                                                 // are trimmed before the exact comparison. On a
                                                 // match, status index 8 of the first customer is
                                                 // checked, so that list needs at least nine entries.
                                                 if (invoice.customers[0].name == SessionDataManagerFacade.GetRetailUserName().Trim(';'))
                                                     invoice.customers[0].statuses[8].isChecked = true;

                                             }

                                             newMinfo.direction = InvoiceDirection.OUTBOUND;
                                             // The total, warehouse number, partner id and object
                                             // id come from the source wrapper. Partner and Object
                                             // must be non-null on both objects or the task
                                             // faults.
                                             newMinfo.totalSum = _mInfo.totalSum;
                                             newMinfo.whNumber = _mInfo.whNumber;
                                             newMinfo.Partner.Id = _mInfo.Partner.Id;
                                             newMinfo.Object.Id = _mInfo.Object.Id;

                                             // IsNewInvoice marks the info as not yet saved, for
                                             // code that opens it later.
                                             newMinfo.IsNewInvoice = true;
                                             MyInvoiceInfo2 mymIfo = newMinfo;

                                             // The new invoice is published to the session before
                                             // RecalcWhAmounts and before the view model is
                                             // created.
                                             SessionDataManagerFacade.setSelectedMyInvoiceInfo(mymIfo);

                                             // Amounts are recalculated once, after every
                                             // warehouse row and the currency data are in place.
                                             productSetV1.RecalcWhAmounts();

                                             {

                                                 // The handler is attached to the Notify event of the
                                                 // returned invoice view model. Completion is
                                                 // reported through that event, not through this
                                                 // task.
                                                 CreatInvoiceVievModel(mymIfo).Notify += CreateInvoiceVievModelComplete_Notify;
                                             }
                                             // The busy flag is cleared right after the view model
                                             // is created, not when Notify fires.
                                             IsLoading = false; // скрыть LoadingBox

                                         }
                                         IsLoading = false;


                                     }
                                     else
                                     {
                                         // A failed query ends the run here with no invoice and no
                                         // log entry; only exceptions reach the logger.
                                         IsLoading = false;
                                     }
                                 }

                                 // Normal completion; the continuation below is not run because
                                 // the task did not fault.
                                 return;


                             }, token).ContinueWith(t =>
                             {
                                 // Runs only when the task faulted. t.Exception is the
                                 // AggregateException wrapping what the body threw; it is logged
                                 // in full to the session server before the busy flag is cleared.
                                 Logger.RegisterMessage(SessionDataManagerFacade.server, t.Exception.ToString());
                                 IsLoading = false; // скрыть LoadingBox
                             }, TaskContinuationOptions.OnlyOnFaulted);
                        }


                    }
                }
               , obj => (SelectedSnt != null)));
            }
        }

        /// <summary>
        /// Left-pads v with zeros to ten characters, so "123" becomes "0000000123". Strings of ten
        /// or more characters are returned unchanged, and v must not be null because its Length is
        /// read first.
        /// </summary>
        private string FormatInvoiceNumber(string v)
        {
            if (v.Length < 10)
            {
                string n = string.Empty;
                // The loop adds 10 - Length zeros; for "12345" that is five, giving "0000012345".
                for (int i = 0; i < 10 - v.Length; i++)
                {

                    n += "0";
                }
                n += v;
                return n;
            }
            return v;
        }

        

        /// <summary>
        /// Builds an SNT from the selected sale in the background. It has no canExecute predicate,
        /// so the SelectedSale check happens inside Execute.
        /// </summary>
        public RelayCommand CreateSntOnSaleCommand
        {
            get
            {
                // The command is created on the first get and cached in createSntOnSaleCommand.
                return createSntOnSaleCommand ?? (createSntOnSaleCommand = new RelayCommand(obj =>
                {
                    // As with the invoice command, a run already in progress causes the click to
                    // be ignored.
                    if (!IsLoading)
                    {
                        if (SelectedSale != null)
                        {
                            IsLoading = true;
                            LoadMsg = "Формирование СНТ..";
                            // The session's selected SNT is reset before the build, so a failed or
                            // cancelled build leaves none selected.
                            SessionDataManagerFacade.setSelectedMySntInfo(null); // сброс выбранной СНТ
                            // This source is passed to ExecuteWithCancelation and lets the cancel
                            // button stop the build. Its token also goes to StartNew, which only
                            // prevents a task that has not yet started.
                            cancelTokenSource = new CancellationTokenSource();
                            token = cancelTokenSource.Token;
                            // This task has no fault continuation, so an exception here does not
                            // clear IsLoading or log anything.
                            Task.Factory.StartNew(() =>
                            {
                                    
                                    // The result travels through the args array: slot 0 starts as
                                    // null, the facade call gets the array by reference, and the
                                    // result is read back from slot 0.
                                    MySntInfo mSnt = null;
                                    object[] args = new object[] { mSnt };
                                    // The cancel button is shown only for the duration of the
                                    // cancellable build and hidden right after it returns.
                                    CancelBtnVisibility = Visibility.Visible;
                                // tryToBuildMySntInfoBySale runs under the facade's cancellation
                                // handling with cancelTokenSource. Whatever it leaves in args[0]
                                // is the outcome.
                                SessionDataManagerFacade.ExecuteWithCancelation(ref args, tryToBuildMySntInfoBySale, cancelTokenSource);

                                CancelBtnVisibility = Visibility.Hidden;
                                    // The "as" cast turns both a left-over null and any
                                    // non-MySntInfo value into null, which sends a cancelled or
                                    // failed build to the else branch.
                                    mSnt = args[0] as MySntInfo;
                                    if (mSnt != null)
                                    {

                                        // The SNT view model is created as non-draft with a
                                        // completion handler attached. IsLoading is not cleared in
                                        // this branch.
                                        CreatSntVievModel(mSnt, isDraft: false).Notify += CreateSntVievModelComplete_Notify;

                                        Logger.RegisterMessage(SessionDataManagerFacade.server, "final stage complete");

                                    }
                                    else
                                    {

                                        // The null result is logged and the busy flag cleared, so
                                        // the command can be run again.
                                        Logger.RegisterMessage(SessionDataManagerFacade.server, "final stage complete but");
                                        IsLoading = false; // скрыть LoadingBox
                                    }
                            }, token);
                        }
                    }
                }
                  ));
            }
        }


    }
}
