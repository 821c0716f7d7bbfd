/*
 * Turns the currently selected sale into a new outbound SNT record for the Kazakh tax service,
 * wrapped in a MySntInfo that the caller receives through the argument array. It fills the header
 * from the sale and its partner, then builds one WhProduct per sale operation row from the good's
 * catalogue rows, VAT group and measure. Each product is filed into the product set that matches
 * its category, and a good seen again is merged into its earlier entry. The MySntInfo is stored in
 * the session before the products are added, and it is returned only if every row is processed
 * without an early exit or exception.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using InvoiceKazakhstan.Converters;
using InvoiceKazakhstan.Facades;
using TelbebexUtilityCenter.Managers;
using InvoiceKazakhstan.SntWebService;
using InvoiceKazakhstan.TaxpayerStoreWebService;
using InvoiceKazakhstan.ENUMs;
using System.Collections.ObjectModel;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel : INotifyPropertyChanged
    {
        #region Methods

        /// <summary>
        /// Hands its result back through args[0] rather than a return value, so a caller must read
        /// that slot. When the method leaves early or an exception is caught, args[0] keeps
        /// whatever the caller put there.
        /// </summary>
        private void tryToBuildMySntInfoBySale(ref object[] args) 
        {
            try
            {
                // Sets the current thread's culture to the value the facade returns for "bg-BG".
                // This stays in effect on the thread after the method returns.
                Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                // The document date is always the moment of building, while the shipping date
                // comes from the sale. Both use an explicit day.month.year pattern.
                var snt = new SntV1();
                snt.date = DateTime.Now.ToString("dd.MM.yyyy");
                snt.shippingDate = SelectedSale.Date.ToString("dd.MM.yyyy");
                // The SNT number is the sale's account number run through FormatInvoiceNumber with
                // "10" appended, so different sales give different numbers only if their formatted
                // account numbers differ.
                snt.number = FormatInvoiceNumber(SelectedSale.Acct.ToString()) + "10";
                snt.currencyCode = SelectedSale.CurrencyRow.Currency;
                snt.customer.name = SelectedSale.PartnerRow.Company;

                // Semicolons are trimmed from both ends of the retail user name before the exact
                // comparison with the partner's company name. When the partner is that retail
                // user, no address or TIN is set, and the consignee is left as the SntV1
                // constructor created it.
                if (snt.customer.name == SessionDataManagerFacade.GetRetailUserName().Trim(';'))
                {
                    snt.customer.statuses[5].isChecked = true; //Физическое лицо
                }
                else
                {
                    // For any other partner the consignee gets the customer's TIN and name, so
                    // customer and consignee are the same party on the generated document.
                    snt.customer.actualAddress = SelectedSale.PartnerRow.Address;
                    snt.customer.tin = SelectedSale.PartnerRow.Bulstat;
                    snt.consignee.tin = snt.customer.tin;
                    snt.consignee.name = snt.customer.name;
                }
                // Create MySnt Info Object.  
                var mySnt = new MySntInfo(snt);
                // The MySntInfo is registered in the session before its fields and products are
                // filled. Code that reads the session's selected MySntInfo while this method is
                // still running sees an incomplete object.
                SessionDataManagerFacade.setSelectedMySntInfo(mySnt);
                // Direction, total, warehouse number and partner and object ids all come from the
                // sale. totalSum is the sale total and is not recomputed from the products built
                // below.
                mySnt.direction = SntWebService.SntDirection.OUTBOUND;
                mySnt.totalSum = SelectedSale.TotalAmount;
                mySnt.whNumber = SelectedSale.Acct.ToString();
                mySnt.Partner.Id = SelectedSale.PartnerRow.Id;
                mySnt.Object.Id = SelectedSale.ObjectRow.Id;
                Logger.RegisterMessage(SessionDataManagerFacade.server, "oper rowsCount:" + SelectedSale.OperationRows.Count);
                // Each operation row becomes one WhProduct. Rows for the same good may end up
                // merged into a single entry further down.
                foreach (OperationRow row in SelectedSale.OperationRows)
                {
                    // The loads run in order because each later call reads fields of the GoodRow
                    // loaded first: the group id, the good type, the tax group, and then the good
                    // id for the catalogue rows.
                    row.LoadGoodRow(row.GoodId);
                    row.GoodRow.LoadGoodGroupRow(row.GoodRow.GroupId);
                    row.GoodRow.LoadGoodTypeName(row.GoodRow.Goodtype);
                    row.GoodRow.LoadVatGroupRow(row.GoodRow.TaxGroup);
                    row.GoodRow.LoadInvoiceKZGoodsInfoList(row.GoodId);
                    ObservableCollection<TaxpayerStore> TaxpayerStoresObservCollection = new ObservableCollection<TaxpayerStore>();
                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to extract getAllStores start");
                    // The store list is fetched again for every operation row and is used here
                    // only as a check that it is non-empty.
                    SessionDataManagerFacade.getAllStores(SessionDataManagerFacade.getStores(), TaxpayerStoresObservCollection);
                    // An empty store list shows a message and returns from the whole method at
                    // once. args[0] is then not set, and the partly filled MySntInfo stays in the
                    // session.
                    if (TaxpayerStoresObservCollection.Count == 0)
                    {
                        SessionDataManagerFacade.ShowMessage("Не удалось получить информацию о ВС. Попробуйте позже.");
                        return;
                    }
                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to extract getAllStores complete");
                    List<InvoiceKZGoodsInfoRow> ikzGoodsInfolist = null;
                    // A null list, rather than an empty one, marks a good with no catalogue rows.
                    // Every field below tests for null to choose between catalogue values and
                    // fallbacks.
                    if (row.GoodRow.InvoiceKZGoodsInfoRowList.Count > 0)
                    {
                        // The default row is placed first, and ties are broken by the highest Id.
                        // For example, rows with Id 3 (default), Id 7 and Id 5 come out in the
                        // order 3, 7, 5, so row 3 supplies all the values below.
                        ikzGoodsInfolist = row.GoodRow.InvoiceKZGoodsInfoRowList.OrderByDescending(r => r.IsDefault).ThenByDescending(r => r.Id).ToList();
                    }
                    // A good counts as ignored only when it has catalogue rows and every one has
                    // IsIgnored equal to 1. A good with no rows is never ignored.
                    bool isIgnored = ikzGoodsInfolist != null ? row.GoodRow.InvoiceKZGoodsInfoRowList.All(i => i.IsIgnored == 1) : false;
                    // The VS flag and the measure code come from DefaultInfoRow, not from the
                    // sorted list, so they are read even when the good has no catalogue rows.
                    bool isVS = row.GoodRow.DefaultInfoRow.IsVS == 1;
                    CodeToMeasureConverter converter = new CodeToMeasureConverter();
                    // A non-empty measure unit code on the default info row wins. Otherwise the
                    // good's first measure is turned into a code by
                    // CodeToMeasureConverter.ConvertBack.
                    string measures = string.IsNullOrEmpty(row.GoodRow.DefaultInfoRow.MeasureUnitCode) ?
                        converter.ConvertBack(row.GoodRow.Measure1, null, null, null).ToString() : row.GoodRow.DefaultInfoRow.MeasureUnitCode;
                    // When the list is non-null it has at least one element, so FirstOrDefault
                    // returns its top row. Goods without catalogue rows get zero or empty values
                    // here.
                    double containerCapacity = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().ContainerCapacity : 0;
                    double exciseRate = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().ExciseRate : 0;
                    string tnvedProductName = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().TnvedName : string.Empty;
                    int truOriginCode = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().TruOriginCode : 0;
                    // The category text is parsed by name into SntProductCategory, and a text with
                    // no matching name throws into the catch below. Without catalogue rows the
                    // category is 0.
                    SntProductCategory ProductCategory = ikzGoodsInfolist != null ? (SntProductCategory)Enum.Parse(typeof(SntProductCategory), ikzGoodsInfolist.FirstOrDefault().Category) : 0;
                    string productType = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().ProductType : string.Empty;
                    string tnvedCode = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().TnvedCode : string.Empty;
                    string kpvedCode = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().KpvedCode : string.Empty;
                    string gtinCode = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().Gtin : string.Empty;
                    string pincode = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().PinCode : string.Empty;
                    double spiritPercent = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().SpiritPercent : 0;
                    double containerInPack = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().ContainerCountInPack : 0;
                    double quantityInPack = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().QuantityInPack : 0;
                    // The product name falls back to the good's own name only when there are no
                    // catalogue rows.
                    string productName = ikzGoodsInfolist != null ? ikzGoodsInfolist.FirstOrDefault().Name : row.GoodRow.Name;
                    WhProduct product = new WhProduct();
                    product.Category = ProductCategory;
                    product.IsIgnored = isIgnored;
                    product.IsVS = isVS;
                    // productName is set again further down, so the value that remains is the one
                    // taken from the top catalogue row when one exists.
                    product.productName = row.GoodRow.Name;
                    product.whProductName = row.GoodRow.Name;
                    product.goodId = row.GoodRow.Id;
                    // The row quantity is copied into every quantity-like field, so liters,
                    // containers, packs and package quantity all start out equal to the sold
                    // quantity.
                    product.quantity = row.Qtty;
                    product.quantityInLiters = row.Qtty;
                    product.containerCount = row.Qtty;
                    product.numberOfPacks = row.Qtty;
                    product.packageQuantity = row.Qtty;
                    product.priceIn = row.PriceIn;
                    product.priceOut = row.PriceOut;
                    // priceWithTax is the gross line total, quantity times the sale price.
                    product.priceWithTax = row.Qtty * row.PriceOut;
                    product.ndsRate = row.GoodRow.VatGroup.VatValue;
                    // VAT is taken out of the gross amount, not added to it. For example, 2 × 60
                    // gives 120, and at a rate of 20 that is 120 × 20 / 120 = 20.00 VAT.
                    product.ndsAmount = Math.Round((product.priceWithTax * product.ndsRate) / 
                        (100 + product.ndsRate), 2);
                    product.IsContained = true;
                    product.measureCode = measures;
                    product.truOriginCode = truOriginCode;
                    product.productionType = productType;
                    product.containerCapacity = containerCapacity;
                    product.tnvedCode = tnvedCode;
                    product.kpvedCode = kpvedCode;
                    product.gtinCode = gtinCode;
                    product.pinCode = pincode;
                    product.tnvedProductName = tnvedProductName;
                    product.spiritPercent = spiritPercent;
                    product.containerCountInPack = containerInPack;
                    product.quantityInPack = quantityInPack;
                    product.productName = productName;
                    // productId joins the KPVED and TNVED codes with "-" and adds "/" plus the
                    // GTIN only when a GTIN is present. Codes A and B with no GTIN give "A-B", and
                    // with GTIN C they give "A-B/C".
                    product.productId = product.kpvedCode + "-" + product.tnvedCode;
                    if (!string.IsNullOrEmpty(product.gtinCode))
                    { product.productId += "/" + product.gtinCode; }

                    product.exciseRate = exciseRate;
                    // Excise is taken out of the amount left after VAT and then cast to float.
                    // Continuing the example, (120 − 20) × 25 / 125 = 20.00 at an excise rate of
                    // 25, so priceWithoutTax becomes 120 − 20 − 20 = 80.
                    product.exciseAmount = (float)Math.Round((product.priceWithTax - product.ndsAmount) * product.exciseRate / (100 + product.exciseRate), 2);
                    product.priceWithoutTax = product.priceWithTax - product.ndsAmount - product.exciseAmount;
                    // Every distinct catalogue name becomes an alias, in the same default-first
                    // order. Nothing is added when the good has no catalogue rows.
                    ikzGoodsInfolist?.ForEach(i =>
                    {
                        if (!product.aliases.Contains(i.Name)) { product.aliases.Add(i.Name); }
                    });

                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to chose category start");
                    // Each category has its own product set on the SNT. In all of them a product
                    // whose goodId is already present is folded into the existing entry by adding
                    // its quantity and money amounts, so one good sold on two rows appears once
                    // with summed totals.
                    switch (ProductCategory)
                    {
                        case SntProductCategory.GENERAL:
                            if (mySnt.Snt.productSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                // Only quantity and the four money amounts are added up in the
                                // merge. Fields such as the liters or package quantities keep the
                                // first row's values.
                                mySnt.Snt.productSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.productSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.productSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.productSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.productSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.productSet.whProducts.Add(product);
                            }
                            break;

                        #region Spirit

                        // The four alcohol categories each fill their own set under alcoholSet,
                        // and the merge rule is the same as for general goods.
                        case SntProductCategory.ETHANOL:
                            if (mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.alcoholSet.ethanolProductSet.whProducts.Add(product);
                            }

                            break;

                        case SntProductCategory.WINEMATERIAL:
                            if (mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.alcoholSet.wineMaterialProductSet.whProducts.Add(product);
                            }
                            break;

                        case SntProductCategory.ALCOHOLBEER:
                            if (mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                // For the two alcohol-drink categories the merge also adds
                                // containerCount, which started as the row quantity.
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().containerCount += product.containerCount;
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Add(product);
                            }
                            break;

                        case SntProductCategory.ALCOHOLEXCEPTBEER:
                            if (mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().containerCount += product.containerCount;
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Add(product);
                            }
                            break;

                        #endregion Spirit                        

                        case SntProductCategory.OIL:
                            if (mySnt.Snt.oilSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.oilSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.oilSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.oilSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.oilSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.oilSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.oilSet.whProducts.Add(product);
                            }
                            break;

                        #region Beofule

                        case SntProductCategory.BIOFUEL:
                            if (mySnt.Snt.biofuelSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.biofuelSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.biofuelSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.biofuelSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.biofuelSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.biofuelSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.biofuelSet.whProducts.Add(product);
                            }
                            break;

                        #endregion Beofule

                        // For tobacco the merge also adds numberOfPacks.
                        case SntProductCategory.TOBACCO:
                            if (mySnt.Snt.tobaccoSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().numberOfPacks += product.numberOfPacks;
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.tobaccoSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.tobaccoSet.whProducts.Add(product);
                            }
                            break;

                        #region ProductWithDigitalMark

                        // Goods with a digital mark go to otherProductWithDigitalMarkSet and are
                        // merged by goodId like the other categories.
                        case SntProductCategory.PRODUCTWITHDIGITALMARK:
                            if (mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.otherProductWithDigitalMarkSet.whProducts.Add(product);
                            }
                            break;

                        #endregion ProductWithDigitalMark

                        case SntProductCategory.EXPORTCONTROL:
                            if (mySnt.Snt.exportControlProductSet.whProducts.Select(p => p.goodId).ToList().Contains(product.goodId))
                            {
                                mySnt.Snt.exportControlProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().quantity += product.quantity;
                                mySnt.Snt.exportControlProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithoutTax += product.priceWithoutTax;
                                mySnt.Snt.exportControlProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().priceWithTax += product.priceWithTax;
                                mySnt.Snt.exportControlProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().exciseAmount += product.exciseAmount;
                                mySnt.Snt.exportControlProductSet.whProducts.Where(p => p.goodId == product.goodId).FirstOrDefault().ndsAmount += product.ndsAmount;
                            }
                            else
                            {
                                mySnt.Snt.exportControlProductSet.whProducts.Add(product);
                            }
                            break;

                        // A category not listed here, including the 0 value given to goods without
                        // catalogue rows, puts the product in no set at all. The product is still
                        // built and still checked below.
                        default:
                            break;

                    }
                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to chose category finish");
                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to CheckIsFullRequiredData start");
                    // The check runs on this row's own product object. When the good was merged
                    // above, this object is not the one kept in the set.
                    product.CheckIsFullRequiredData();
                    Logger.RegisterMessage(SessionDataManagerFacade.server, "Attempting to CheckIsFullRequiredData finish");
                }
                Logger.RegisterMessage(SessionDataManagerFacade.server, "final stage start");
                // IsNewSnt is set and the result is published through args[0] only after every
                // operation row has been handled.
                mySnt.IsNewSnt = true;
                args[0] = mySnt;

            }
            catch (Exception ex)
            {
                // The full message and stack trace go to the log, while the user sees at most the
                // first 100 characters. A 250-character message, for example, shows its first 100.
                SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                SessionDataManagerFacade.ShowMessage(ex.Message.Substring(0, Math.Min(100, ex.Message.Length)));
            }
        }
        #endregion		
    }
}
