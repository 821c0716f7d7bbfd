/*
 * Copies the goods and stock balances of a selected SNT document into session-held tables through
 * SessionDataManagerFacade. The single private method first writes one document entry for the
 * document's warehouse number. It then walks ten product collections in a fixed order: general,
 * ethanol, wine material, beer, alcohol except beer, oil, biofuel, tobacco, other products with a
 * digital mark, and export control. For each product it calls ClearDefaultGoodsInfo on the
 * warehouse good id, inserts or updates a goods row keyed by product name and warehouse container
 * capacity, and then inserts or updates a balance row keyed by balance id and session TIN. No
 * view-model state is read or changed, nothing here raises PropertyChanged, and all shared state
 * sits behind the static facade.
 */
using System.ComponentModel;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;

namespace InvoiceKazakhstan.Models.ViewModels;

public partial class SntViewModel : INotifyPropertyChanged
{
    /// <summary>
    /// Takes the chosen document wrapper and returns nothing, reporting no per-product outcome; its
    /// only effects are the facade calls. selectedSnt, its Snt, and every set and products list
    /// dereferenced below must be non-null. A null at any of them throws a NullReferenceException
    /// that stops the method at that point, so none of the later categories are processed. An empty
    /// products list just skips its loop, and any exception from a facade call likewise ends the
    /// method before the remaining categories.
    /// </summary>
    private void AddSaleInfoToInvoiceKZdbTable(MySntInfo selectedSnt)
    {
        // The document entry is written once, before any product, from whNumber and the fixed
        // value 2. It is not repeated per category, so a document with no products at all still
        // makes exactly this one call.
        SessionDataManagerFacade.AddInvoiceKZDocumentsInfo(selectedSnt.whNumber, 2);
        // General products come first. Unlike the other nine loops, the measure unit here comes
        // from the SNT product's own measureUnitCode rather than whProduct.measureCode. The pin
        // code, spirit percent, production type and pack slots are all passed as string.Empty or
        // 0.0.
        foreach (SntProductV1 product in selectedSnt.Snt.productSet.products)
        {
            // Runs for every product before the existence test and whichever branch follows, so
            // its effect on this goodId always comes before the goods insert or update below.
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product.whProduct.goodId);
            // The goods lookup key is the pair of product name and warehouse container capacity,
            // not goodId. Two products with the same name but capacities of 0.5 and 1.0 are looked
            // up separately. A later product with the same name and capacity as an earlier one is
            // checked against whatever the store holds at that moment.
            if (SessionDataManagerFacade.HasGoodsInfo(product.productName, product.whProduct.containerCapacity))
            {
                // The update path passes 17 arguments. Numeric slots this category does not use
                // are set to 0.0 and text slots to string.Empty, in the same positions the add
                // call below uses.
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product.productName, product.whProduct.goodId, 0.0,
                    product.tnvedCode, product.whProduct.kpvedCode, product.gtinCode, product.exciseRate, string.Empty,
                    product.truOriginCode, product.whProduct.tnvedProductName, 0.0, string.Empty, 0.0, 0.0, string.Empty,
                    product.measureUnitCode, SntProductCategory.GENERAL);
            }
            else
            {
                // The insert path passes the same 17 values followed by the constants 1, 0, 1,
                // which only the add call takes. Reordering arguments here without matching the
                // update call above would make the two paths store different data for the same
                // product.
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product.productName, product.whProduct.goodId, 0.0,
                    product.tnvedCode, product.whProduct.kpvedCode, product.gtinCode, product.exciseRate, string.Empty,
                    product.truOriginCode, product.whProduct.tnvedProductName, 0.0, string.Empty, 0.0, 0.0, string.Empty,
                    product.measureUnitCode, SntProductCategory.GENERAL, 1, 0, 1);
            }
            // The balance lookup is scoped by the session TIN from getSessionTin, so the same
            // balanceId under a different TIN takes the insert path. The TIN is fetched again for
            // the write itself rather than kept in a local, so each call uses the value current at
            // that call.
            if (SessionDataManagerFacade.HasBalanceInfo(product.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                // The update path reads the category from the balance object itself,
                // product.balance.category.
                SessionDataManagerFacade.UpBalanceInfo(product.balance.balanceId, product.whProduct.goodId,
                    product.balance.containerCapacity, product.balance.category, product.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product.balance.exciseRate, product.balance.productType,
                    product.balance.containerCountInPack, product.balance.quantityInPack, product.balance.datamatrix);
            }
            else
            {
                // The insert path passes SntProductCategory.GENERAL instead of balance.category,
                // so a newly inserted general balance is stored as GENERAL whatever its balance
                // object holds.
                SessionDataManagerFacade.AddBalanceInfo(product.balance.balanceId, product.whProduct.goodId,
                    product.balance.containerCapacity, SntProductCategory.GENERAL, product.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product.balance.exciseRate, product.balance.productType,
                    product.balance.containerCountInPack, product.balance.quantityInPack, product.balance.datamatrix);
            }
        }
        // Ethanol products sit under alcoholSet, so both alcoholSet and ethanolProductSet must be
        // non-null. The goods row gains pinCode and spiritPercent, and from here on the measure
        // code comes from whProduct.measureCode.
        foreach (SntEthanolProductV1 product2 in selectedSnt.Snt.alcoholSet.ethanolProductSet.products)
        {
            // The same clearing step as for general products, again before the goods existence
            // check.
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product2.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product2.productName, product2.whProduct.containerCapacity))
            {
                // Update with category ETHANOL. The spirit percent goes into the slot the general
                // loop fills with 0.0.
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product2.productName, product2.whProduct.goodId, 0.0,
                    product2.tnvedCode, product2.whProduct.kpvedCode, product2.gtinCode, product2.exciseRate, product2.pinCode,
                    product2.truOriginCode, product2.whProduct.tnvedProductName, product2.spiritPercent, string.Empty, 0.0,
                    0.0, string.Empty, product2.whProduct.measureCode, SntProductCategory.ETHANOL);
            }
            else
            {
                // Insert for ethanol: the same values as the update, plus the trailing 1, 0, 1.
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product2.productName, product2.whProduct.goodId, 0.0,
                    product2.tnvedCode, product2.whProduct.kpvedCode, product2.gtinCode, product2.exciseRate, product2.pinCode,
                    product2.truOriginCode, product2.whProduct.tnvedProductName, product2.spiritPercent, string.Empty, 0.0,
                    0.0, string.Empty, product2.whProduct.measureCode, SntProductCategory.ETHANOL, 1, 0, 1);
            }
            // The same TIN-scoped balance lookup as in the general loop.
            if (SessionDataManagerFacade.HasBalanceInfo(product2.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                // Both balance branches of this loop pass SntProductCategory.ETHANOL rather than
                // balance.category, so the stored ethanol category never depends on the balance
                // object.
                SessionDataManagerFacade.UpBalanceInfo(product2.balance.balanceId, product2.whProduct.goodId,
                    product2.balance.containerCapacity, SntProductCategory.ETHANOL, product2.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product2.balance.exciseRate, product2.balance.productType,
                    product2.balance.containerCountInPack, product2.balance.quantityInPack, product2.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product2.balance.balanceId, product2.whProduct.goodId,
                    product2.balance.containerCapacity, SntProductCategory.ETHANOL, product2.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product2.balance.exciseRate, product2.balance.productType,
                    product2.balance.containerCountInPack, product2.balance.quantityInPack, product2.balance.datamatrix);
            }
        }
        // Wine material passes pinCode but leaves the spirit percent slot at 0.0. Both balance
        // branches read balance.category.
        foreach (SntWineMaterialProductV1 product3 in selectedSnt.Snt.alcoholSet.wineMaterialProductSet.products)
        {
            // Clears default goods info for the wine-material good id before the lookup, the same
            // as in every loop.
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product3.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product3.productName, product3.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product3.productName, product3.whProduct.goodId, 0.0,
                    product3.tnvedCode, product3.whProduct.kpvedCode, product3.gtinCode, product3.exciseRate, product3.pinCode,
                    product3.truOriginCode, product3.whProduct.tnvedProductName, 0.0, string.Empty, 0.0, 0.0, string.Empty,
                    product3.whProduct.measureCode, SntProductCategory.WINEMATERIAL);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product3.productName, product3.whProduct.goodId, 0.0,
                    product3.tnvedCode, product3.whProduct.kpvedCode, product3.gtinCode, product3.exciseRate, product3.pinCode,
                    product3.truOriginCode, product3.whProduct.tnvedProductName, 0.0, string.Empty, 0.0, 0.0, string.Empty,
                    product3.whProduct.measureCode, SntProductCategory.WINEMATERIAL, 1, 0, 1);
            }
            // The balance existence test is again keyed by balanceId and session TIN.
            if (SessionDataManagerFacade.HasBalanceInfo(product3.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product3.balance.balanceId, product3.whProduct.goodId,
                    product3.balance.containerCapacity, product3.balance.category, product3.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product3.balance.exciseRate, product3.balance.productType,
                    product3.balance.containerCountInPack, product3.balance.quantityInPack, product3.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product3.balance.balanceId, product3.whProduct.goodId,
                    product3.balance.containerCapacity, product3.balance.category, product3.balance.truOriginCode,
                    SessionDataManagerFacade.getSessionTin(), product3.balance.exciseRate, product3.balance.productType,
                    product3.balance.containerCountInPack, product3.balance.quantityInPack, product3.balance.datamatrix);
            }
        }
        // For beer, the third goods argument is the SNT product's own containerCapacity rather
        // than 0.0. productType and containerCountInPack also fill slots that the earlier loops
        // leave empty, and no pin code is passed.
        foreach (SntAlcoholBeerProductV1 product4 in selectedSnt.Snt.alcoholSet.alcoholBeerProductSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product4.whProduct.goodId);
            // The lookup key uses whProduct.containerCapacity, while the stored value uses the SNT
            // line's containerCapacity. A product with 0.5 in whProduct and 0.45 in the SNT line
            // is therefore found by 0.5 but written with 0.45.
            if (SessionDataManagerFacade.HasGoodsInfo(product4.productName, product4.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product4.productName, product4.whProduct.goodId, product4.containerCapacity,
                    product4.tnvedCode, product4.whProduct.kpvedCode, product4.gtinCode, product4.exciseRate, string.Empty,
                    product4.truOriginCode, product4.whProduct.tnvedProductName, 0.0, product4.productType, product4.containerCountInPack,
                    0.0, string.Empty, product4.whProduct.measureCode, SntProductCategory.ALCOHOLBEER);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product4.productName, product4.whProduct.goodId, product4.containerCapacity,
                    product4.tnvedCode, product4.whProduct.kpvedCode, product4.gtinCode, product4.exciseRate, string.Empty,
                    product4.truOriginCode, product4.whProduct.tnvedProductName, 0.0, product4.productType, product4.containerCountInPack,
                    0.0, string.Empty, product4.whProduct.measureCode, SntProductCategory.ALCOHOLBEER, 1, 0, 1);
            }
            // Beer balances follow the common pattern, with the category taken from
            // balance.category in both branches.
            if (SessionDataManagerFacade.HasBalanceInfo(product4.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product4.balance.balanceId, product4.whProduct.goodId, product4.balance.containerCapacity,
                    product4.balance.category, product4.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product4.balance.exciseRate, product4.balance.productType, product4.balance.containerCountInPack,
                    product4.balance.quantityInPack, product4.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product4.balance.balanceId, product4.whProduct.goodId, product4.balance.containerCapacity,
                    product4.balance.category, product4.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product4.balance.exciseRate, product4.balance.productType, product4.balance.containerCountInPack,
                    product4.balance.quantityInPack, product4.balance.datamatrix);
            }
        }
        // Alcohol except beer fills the most goods slots: containerCapacity, pinCode,
        // spiritPercent and productionType. productionType goes into the slot where beer passes
        // productType.
        foreach (SntAlcoholExceptBeerProductV1 product5 in selectedSnt.Snt.alcoholSet.alcoholExceptBeerProductSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product5.whProduct.goodId);
            // Like beer, the key uses the warehouse capacity while the third argument carries the
            // SNT line's capacity.
            if (SessionDataManagerFacade.HasGoodsInfo(product5.productName, product5.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product5.productName, product5.whProduct.goodId, product5.containerCapacity,
                    product5.tnvedCode, product5.whProduct.kpvedCode, product5.gtinCode, product5.exciseRate, product5.pinCode,
                    product5.truOriginCode, product5.whProduct.tnvedProductName, product5.spiritPercent, product5.productionType, 0.0,
                    0.0, string.Empty, product5.whProduct.measureCode, SntProductCategory.ALCOHOLEXCEPTBEER);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product5.productName, product5.whProduct.goodId, product5.containerCapacity,
                    product5.tnvedCode, product5.whProduct.kpvedCode, product5.gtinCode, product5.exciseRate, product5.pinCode,
                    product5.truOriginCode, product5.whProduct.tnvedProductName, product5.spiritPercent, product5.productionType, 0.0,
                    0.0, string.Empty, product5.whProduct.measureCode, SntProductCategory.ALCOHOLEXCEPTBEER, 1, 0, 1);
            }
            // Balance upsert for this category, keyed by balanceId and the session TIN.
            if (SessionDataManagerFacade.HasBalanceInfo(product5.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product5.balance.balanceId, product5.whProduct.goodId, product5.balance.containerCapacity,
                    product5.balance.category, product5.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product5.balance.exciseRate, product5.balance.productType, product5.balance.containerCountInPack,
                    product5.balance.quantityInPack, product5.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product5.balance.balanceId, product5.whProduct.goodId, product5.balance.containerCapacity,
                    product5.balance.category, product5.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product5.balance.exciseRate, product5.balance.productType, product5.balance.containerCountInPack,
                    product5.balance.quantityInPack, product5.balance.datamatrix);
            }
        }
        // Oil passes string.Empty for GTIN but does pass pinCode. Everything else follows the
        // general pattern, using whProduct.measureCode.
        foreach (SntOilProductV1 product6 in selectedSnt.Snt.oilSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product6.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product6.productName, product6.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product6.productName, product6.whProduct.goodId, 0.0,
                    product6.tnvedCode, product6.whProduct.kpvedCode, string.Empty, product6.exciseRate, product6.pinCode,
                    product6.truOriginCode, product6.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product6.whProduct.measureCode, SntProductCategory.OIL);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product6.productName, product6.whProduct.goodId, 0.0,
                    product6.tnvedCode, product6.whProduct.kpvedCode, string.Empty, product6.exciseRate, product6.pinCode,
                    product6.truOriginCode, product6.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product6.whProduct.measureCode, SntProductCategory.OIL, 1, 0, 1);
            }
            // The oil balance branch choice works the same way, and balance.category is kept in
            // both branches.
            if (SessionDataManagerFacade.HasBalanceInfo(product6.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product6.balance.balanceId, product6.whProduct.goodId, product6.balance.containerCapacity,
                    product6.balance.category, product6.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product6.balance.exciseRate, product6.balance.productType, product6.balance.containerCountInPack,
                    product6.balance.quantityInPack, product6.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product6.balance.balanceId, product6.whProduct.goodId, product6.balance.containerCapacity,
                    product6.balance.category, product6.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product6.balance.exciseRate, product6.balance.productType, product6.balance.containerCountInPack,
                    product6.balance.quantityInPack, product6.balance.datamatrix);
            }
        }
        // For biofuel, both the GTIN and pin code slots are string.Empty. The goods row therefore
        // carries only the TN VED and KPVED codes, excise rate, origin code, name and measure code
        // beyond its key.
        foreach (SntBiofuelProductV1 product7 in selectedSnt.Snt.biofuelSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product7.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product7.productName, product7.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product7.productName, product7.whProduct.goodId, 0.0,
                    product7.tnvedCode, product7.whProduct.kpvedCode, string.Empty, product7.exciseRate, string.Empty,
                    product7.truOriginCode, product7.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product7.whProduct.measureCode, SntProductCategory.BIOFUEL);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product7.productName, product7.whProduct.goodId, 0.0,
                    product7.tnvedCode, product7.whProduct.kpvedCode, string.Empty, product7.exciseRate, string.Empty,
                    product7.truOriginCode, product7.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product7.whProduct.measureCode, SntProductCategory.BIOFUEL, 1, 0, 1);
            }
            // The biofuel balance upsert is unchanged from the other categories.
            if (SessionDataManagerFacade.HasBalanceInfo(product7.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product7.balance.balanceId, product7.whProduct.goodId, product7.balance.containerCapacity,
                    product7.balance.category, product7.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product7.balance.exciseRate, product7.balance.productType, product7.balance.containerCountInPack,
                    product7.balance.quantityInPack, product7.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product7.balance.balanceId, product7.whProduct.goodId, product7.balance.containerCapacity,
                    product7.balance.category, product7.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product7.balance.exciseRate, product7.balance.productType, product7.balance.containerCountInPack,
                    product7.balance.quantityInPack, product7.balance.datamatrix);
            }
        }
        // Tobacco passes GTIN and pinCode, and it is the only loop that puts the product's
        // quantityInPack into the goods slot that every other loop fills with 0.0.
        foreach (SntTobaccoProductV1 product8 in selectedSnt.Snt.tobaccoSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product8.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product8.productName, product8.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product8.productName, product8.whProduct.goodId, 0.0,
                    product8.tnvedCode, product8.whProduct.kpvedCode, product8.gtinCode, product8.exciseRate, product8.pinCode,
                    product8.truOriginCode, product8.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    product8.quantityInPack, string.Empty, product8.whProduct.measureCode, SntProductCategory.TOBACCO);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product8.productName, product8.whProduct.goodId, 0.0,
                    product8.tnvedCode, product8.whProduct.kpvedCode, product8.gtinCode, product8.exciseRate, product8.pinCode,
                    product8.truOriginCode, product8.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    product8.quantityInPack, string.Empty, product8.whProduct.measureCode, SntProductCategory.TOBACCO, 1, 0, 1);
            }
            // Tobacco balances also carry quantityInPack from the balance object, separately from
            // the goods value above.
            if (SessionDataManagerFacade.HasBalanceInfo(product8.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product8.balance.balanceId, product8.whProduct.goodId, product8.balance.containerCapacity,
                    product8.balance.category, product8.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product8.balance.exciseRate, product8.balance.productType, product8.balance.containerCountInPack,
                    product8.balance.quantityInPack, product8.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product8.balance.balanceId, product8.whProduct.goodId, product8.balance.containerCapacity,
                    product8.balance.category, product8.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product8.balance.exciseRate, product8.balance.productType, product8.balance.containerCountInPack,
                    product8.balance.quantityInPack, product8.balance.datamatrix);
            }
        }
        // Other products with a digital mark pass GTIN but leave the pin code empty, and use
        // category PRODUCTWITHDIGITALMARK.
        foreach (SntOtherProductWithDigitalMarkV1 product9 in selectedSnt.Snt.otherProductWithDigitalMarkSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product9.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product9.productName, product9.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product9.productName, product9.whProduct.goodId, 0.0,
                    product9.tnvedCode, product9.whProduct.kpvedCode, product9.gtinCode, product9.exciseRate, string.Empty,
                    product9.truOriginCode, product9.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product9.whProduct.measureCode, SntProductCategory.PRODUCTWITHDIGITALMARK);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product9.productName, product9.whProduct.goodId, 0.0,
                    product9.tnvedCode, product9.whProduct.kpvedCode, product9.gtinCode, product9.exciseRate, string.Empty,
                    product9.truOriginCode, product9.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product9.whProduct.measureCode, SntProductCategory.PRODUCTWITHDIGITALMARK, 1, 0, 1);
            }
            // Balance upsert for digitally marked products, with the category read from the
            // balance object.
            if (SessionDataManagerFacade.HasBalanceInfo(product9.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product9.balance.balanceId, product9.whProduct.goodId, product9.balance.containerCapacity,
                    product9.balance.category, product9.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product9.balance.exciseRate, product9.balance.productType, product9.balance.containerCountInPack,
                    product9.balance.quantityInPack, product9.balance.datamatrix);
            }
            else
            {
                SessionDataManagerFacade.AddBalanceInfo(product9.balance.balanceId, product9.whProduct.goodId, product9.balance.containerCapacity,
                    product9.balance.category, product9.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product9.balance.exciseRate, product9.balance.productType, product9.balance.containerCountInPack,
                    product9.balance.quantityInPack, product9.balance.datamatrix);
            }
        }
        // Export control is the last category processed and passes neither GTIN nor pin code. It
        // only runs if every earlier loop completed without an exception.
        foreach (SntExportControlProductV1 product10 in selectedSnt.Snt.exportControlProductSet.products)
        {
            SessionDataManagerFacade.ClearDefaultGoodsInfo(product10.whProduct.goodId);
            if (SessionDataManagerFacade.HasGoodsInfo(product10.productName, product10.whProduct.containerCapacity))
            {
                SessionDataManagerFacade.UpInvoiceKZGoodsInfo(product10.productName, product10.whProduct.goodId, 0.0,
                    product10.tnvedCode, product10.whProduct.kpvedCode, string.Empty, product10.exciseRate, string.Empty,
                    product10.truOriginCode, product10.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product10.whProduct.measureCode, SntProductCategory.EXPORTCONTROL);
            }
            else
            {
                SessionDataManagerFacade.AddInvoiceKZGoodsInfo(product10.productName, product10.whProduct.goodId, 0.0,
                    product10.tnvedCode, product10.whProduct.kpvedCode, string.Empty, product10.exciseRate, string.Empty,
                    product10.truOriginCode, product10.whProduct.tnvedProductName, 0.0, string.Empty, 0.0,
                    0.0, string.Empty, product10.whProduct.measureCode, SntProductCategory.EXPORTCONTROL, 1, 0, 1);
            }
            // The same TIN-scoped balance check closes the per-product sequence for the final
            // category.
            if (SessionDataManagerFacade.HasBalanceInfo(product10.balance.balanceId, SessionDataManagerFacade.getSessionTin()))
            {
                SessionDataManagerFacade.UpBalanceInfo(product10.balance.balanceId, product10.whProduct.goodId, product10.balance.containerCapacity,
                    product10.balance.category, product10.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product10.balance.exciseRate, product10.balance.productType, product10.balance.containerCountInPack,
                    product10.balance.quantityInPack, product10.balance.datamatrix);
            }
            else
            {
                // This is the last facade write of the method. After it returns, every product
                // across all ten sets has had its goods row and its balance row either inserted or
                // updated.
                SessionDataManagerFacade.AddBalanceInfo(product10.balance.balanceId, product10.whProduct.goodId, product10.balance.containerCapacity,
                    product10.balance.category, product10.balance.truOriginCode, SessionDataManagerFacade.getSessionTin(),
                    product10.balance.exciseRate, product10.balance.productType, product10.balance.containerCountInPack,
                    product10.balance.quantityInPack, product10.balance.datamatrix);
            }
        }
    }
}
