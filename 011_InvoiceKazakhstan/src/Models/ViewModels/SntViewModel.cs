/*
 * Builds a new MySntInfo from an existing one, carrying over the document header, the parties and
 * the warehouse product data, then flags the result as new. Header fields are assigned directly
 * and the four parties go through Clone. Each of the ten product sets then follows the same
 * pattern: if the source set has product lines, its whProducts are filtered to those whose goodId
 * some product line points at. Each surviving entry is rebuilt field by field, with deduplicated
 * aliases and cloned balances, and the set's stored totalPriceWithTax is added to totalSum. Any
 * exception is logged, shown in shortened form and answered with a default MySntInfo instead of a
 * partial copy.
 */
using System;
using System.ComponentModel;
using System.Linq;
using InvoiceKazakhstan.Facades;


namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class SntViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Returns a new MySntInfo built from src. Exceptions raised while copying are caught
        /// inside this method. That covers a null src, a null party, a null product set or
        /// collection, and a failing Clone. On those paths the caller receives the default object
        /// from the first statement, never a half-built copy, because the result variable is
        /// replaced only at the very end of the try block.
        /// </summary>
        MySntInfo tryToCopyMySntInfo(MySntInfo src)
        {
            // Fallback result from the parameterless constructor. No data from src goes into it,
            // and this method sets nothing on it, so on failure its fields, IsNewSnt included,
            // hold whatever that constructor gives them.
            MySntInfo mySnt = new MySntInfo();
            // Everything from the culture change to the final assignment is inside this block, so
            // a failure at any step goes to the same catch.
            try
            {
                // Sets the current thread's culture to the facade's result for the "bg-BG" name
                // before any copying. It is not restored afterwards, so culture-sensitive
                // formatting and parsing that runs later on this same thread also uses it. A
                // failure inside SetUICulture is caught like any copy failure.
                System.Threading.Thread.CurrentThread.CurrentCulture = SessionDataManagerFacade.SetUICulture("bg-BG");
                // s is the source document. Every later read of a product set goes through s, and
                // every write goes to mySntInfo.Snt, so source and target never mix inside a
                // block.
                var s = src.Snt;
                // Date, shipping date, number and currency code are assigned directly. Customer,
                // consignee, seller and consignor go through their Clone method instead of being
                // assigned. Any SntV1 field not listed keeps its default in the copy. A null party
                // throws here and sends the method to the catch.
                var newSnt = new SntV1
                {
                    date = s.date,
                    shippingDate = s.shippingDate,
                    number = s.number,
                    currencyCode = s.currencyCode,
                    customer = s.customer.Clone(),
                    consignee = s.consignee.Clone(),
                    seller = s.seller.Clone(),
                    consignor = s.consignor.Clone(),
                };

                // totalSum starts at 0 and grows only through the set blocks below. Partner = { Id
                // = ... } and Object = { Id = ... } are nested initializers: they do not create
                // objects but set Id on the Partner and Object instances the new MySntInfo already
                // holds. So only the Id is taken from src, and a null instance at that point would
                // throw.
                var mySntInfo = new MySntInfo(newSnt)
                {
                    direction = src.direction,
                    totalSum = 0,
                    whNumber = src.whNumber,
                    Partner={Id = src.Partner.Id},
                    Object={Id = src.Object.Id},
                };

                // The goods set is processed only when it has product lines. With none, none of
                // its whProducts are copied and its total is not added, even if whProducts itself
                // is not empty. The product lines are not copied into the new Snt by this method;
                // only the matching warehouse entries are.
                if (s.productSet.products.Count > 0)
                {
                    // Iterates the source warehouse entries in their stored order, so the copies
                    // are appended to the new set in that same order.
                    foreach (var wp in s.productSet.whProducts)
                    {
                        // Keeps a warehouse entry only if at least one product line's whProduct
                        // has the same goodId. Example: product lines point at goodIds 5 and 7,
                        // and whProducts hold 5, 6 and 7; entries 5 and 7 are copied and 6 is
                        // dropped. The goodId projection is rebuilt for each entry, so the work
                        // grows as lines times entries. A product line with a null whProduct
                        // throws here.
                        if (s.productSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            // Builds a fresh WhProduct and copies its flags, names, codes,
                            // quantities, prices and tax fields one by one. A WhProduct field not
                            // named in this list keeps its default in the copy. The same list is
                            // repeated in every set below, so a field added to this list is copied
                            // only in the sets whose list is also extended.
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            // ToList takes a snapshot of the source aliases before iterating. Each
                            // alias is then added only if the new entry's list does not already
                            // contain it.
                            wp.aliases.ToList().ForEach(i =>
                            {
                                // This check drops duplicates and skips any alias the new
                                // WhProduct already holds. Example: source aliases A, A, B become
                                // A, B in the copy.
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            // store is assigned as is rather than through Clone, unlike the
                            // balances below.
                            whProduct.store = wp.store;
                            // customerStore is carried over only in the goods set. The other nine
                            // sets below copy store alone.
                            whProduct.customerStore = wp.customerStore;

                            // Clears balances first, so the copy holds only clones of the source
                            // balances and nothing the WhProduct constructor may have placed
                            // there.
                            whProduct.balances.Clear();
                            // Each source balance is added through its Clone, in source order,
                            // instead of being added as the source's own entry.
                            wp.balances.ToList().ForEach(b =>
                                {
                                    whProduct.balances.Add(b.Clone());
                                });

                            // Appends the rebuilt entry to the goods set of the new Snt, which
                            // came from the SntV1 built at the top of the method.
                            mySntInfo.Snt.productSet.whProducts.Add(whProduct);
                        }
                    }
                    // Adds the source set's stored totalPriceWithTax rather than summing the
                    // copied entries, so entries dropped by the goodId filter do not lower it.
                    // Example: a goods total of 1000 and a tobacco total of 250, with every other
                    // set empty, give a totalSum of 1250.
                    mySntInfo.totalSum += s.productSet.totalPriceWithTax;
                }
                // Ethanol set, reached through s.alcoholSet. If its products list is empty, its
                // entries, operationCode and total are all skipped.
                if (s.alcoholSet.ethanolProductSet.products.Count > 0)
                {
                    // Walks the ethanol set's own whProducts, not the goods set's, so an entry
                    // must appear in this set to be copied here.
                    foreach (var wp in s.alcoholSet.ethanolProductSet.whProducts)
                    {
                        // Uses the same goodId rule as the goods set, checked only against the
                        // ethanol product lines.
                        if (s.alcoholSet.ethanolProductSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            // Same field-by-field rebuild as for goods entries. The copy starts
                            // from a new WhProduct, not from the goods copy.
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            // From here on only store is carried over, so customerStore stays at
                            // the new WhProduct's default in this and every later set.
                            whProduct.store = wp.store;

                            // Cleared before cloning for the same reason as in the goods set: only
                            // the source balances end up in the copy.
                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the ethanol set under the new Snt's alcoholSet.
                            mySntInfo.Snt.alcoholSet.ethanolProductSet.whProducts.Add(whProduct);
                        }
                    }

                    // operationCode is copied only when the set has product lines, after its
                    // entries. An empty set leaves the new Snt's value at its default.
                    mySntInfo.Snt.alcoholSet.ethanolProductSet.operationCode = s.alcoholSet.ethanolProductSet.operationCode;

                    // Adds the ethanol set's stored total to the running sum built by the goods
                    // block.
                    mySntInfo.totalSum += s.alcoholSet.ethanolProductSet.totalPriceWithTax;
                }
                // Wine-material set. Entries and total are copied by the same pattern, but no
                // operationCode is read from src for it.
                if (s.alcoholSet.wineMaterialProductSet.products.Count > 0)
                {
                    foreach (var wp in s.alcoholSet.wineMaterialProductSet.whProducts)
                    {
                        // An entry survives only if a wine-material product line points at its
                        // goodId.
                        if (s.alcoholSet.wineMaterialProductSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the wine-material set under the new Snt's alcoholSet.
                            mySntInfo.Snt.alcoholSet.wineMaterialProductSet.whProducts.Add(whProduct);
                        }
                    }

                    // Adds the wine-material set's stored total.
                    mySntInfo.totalSum += s.alcoholSet.wineMaterialProductSet.totalPriceWithTax;
                }
                // Beer set. It is filtered, rebuilt and totalled like the others, and its
                // operationCode is copied as well.
                if (s.alcoholSet.alcoholBeerProductSet.products.Count > 0)
                {
                    foreach (var wp in s.alcoholSet.alcoholBeerProductSet.whProducts)
                    {
                        // Same goodId filter, checked against the beer product lines only.
                        if (s.alcoholSet.alcoholBeerProductSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the beer set under the new Snt's alcoholSet.
                            mySntInfo.Snt.alcoholSet.alcoholBeerProductSet.whProducts.Add(whProduct);
                        }
                    }

                    // Copied only on this non-empty path, like the ethanol set's code.
                    mySntInfo.Snt.alcoholSet.alcoholBeerProductSet.operationCode = s.alcoholSet.alcoholBeerProductSet.operationCode;

                    // Adds the beer set's stored total.
                    mySntInfo.totalSum += s.alcoholSet.alcoholBeerProductSet.totalPriceWithTax;
                }
                // Alcohol other than beer, handled exactly like the beer set, including the
                // operationCode copy.
                if (s.alcoholSet.alcoholExceptBeerProductSet.products.Count > 0)
                {
                    foreach (var wp in s.alcoholSet.alcoholExceptBeerProductSet.whProducts)
                    {
                        // An entry survives only if one of this set's own product lines points at
                        // its goodId.
                        if (s.alcoholSet.alcoholExceptBeerProductSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the matching set under the new Snt's alcoholSet.
                            mySntInfo.Snt.alcoholSet.alcoholExceptBeerProductSet.whProducts.Add(whProduct);
                        }
                    }

                    // Copied only when the set has product lines.
                    mySntInfo.Snt.alcoholSet.alcoholExceptBeerProductSet.operationCode = s.alcoholSet.alcoholExceptBeerProductSet.operationCode;

                    // Adds this set's stored total.
                    mySntInfo.totalSum += s.alcoholSet.alcoholExceptBeerProductSet.totalPriceWithTax;
                }
                // Oil set, which sits directly on the Snt rather than under alcoholSet. It goes
                // through the same filter, rebuild, operationCode and total steps.
                if (s.oilSet.products.Count > 0)
                {
                    foreach (var wp in s.oilSet.whProducts)
                    {
                        // Filtered against the oil product lines only.
                        if (s.oilSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the new Snt's oil set.
                            mySntInfo.Snt.oilSet.whProducts.Add(whProduct);
                        }
                    }

                    // Oil operationCode, copied only on this non-empty path.
                    mySntInfo.Snt.oilSet.operationCode = s.oilSet.operationCode;

                    // Adds the oil set's stored total.
                    mySntInfo.totalSum += s.oilSet.totalPriceWithTax;
                }
                // Biofuel set, handled like the oil set.
                if (s.biofuelSet.products.Count > 0)
                {
                    foreach (var wp in s.biofuelSet.whProducts)
                    {
                        // Filtered against the biofuel product lines only.
                        if (s.biofuelSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the new Snt's biofuel set.
                            mySntInfo.Snt.biofuelSet.whProducts.Add(whProduct);
                        }
                    }

                    // Biofuel operationCode, copied only when the set has product lines.
                    mySntInfo.Snt.biofuelSet.operationCode = s.biofuelSet.operationCode;

                    // Adds the biofuel set's stored total.
                    mySntInfo.totalSum += s.biofuelSet.totalPriceWithTax;
                }
                // Tobacco set, handled like the oil set, including the operationCode copy.
                if (s.tobaccoSet.products.Count > 0)
                {
                    foreach (var wp in s.tobaccoSet.whProducts)
                    {
                        // Filtered against the tobacco product lines only.
                        if (s.tobaccoSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the new Snt's tobacco set.
                            mySntInfo.Snt.tobaccoSet.whProducts.Add(whProduct);
                        }
                    }

                    // Tobacco operationCode, copied only on this non-empty path.
                    mySntInfo.Snt.tobaccoSet.operationCode = s.tobaccoSet.operationCode;

                    // Adds the tobacco set's stored total.
                    mySntInfo.totalSum += s.tobaccoSet.totalPriceWithTax;
                }
                // Digitally marked goods. Entries and total are copied, but no operationCode is
                // read for this set.
                if (s.otherProductWithDigitalMarkSet.products.Count > 0)
                {
                    foreach (var wp in s.otherProductWithDigitalMarkSet.whProducts)
                    {
                        // Filtered against this set's own product lines only.
                        if (s.otherProductWithDigitalMarkSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the new Snt's digitally marked set.
                            mySntInfo.Snt.otherProductWithDigitalMarkSet.whProducts.Add(whProduct);
                        }
                    }

                    // Adds this set's stored total.
                    mySntInfo.totalSum += s.otherProductWithDigitalMarkSet.totalPriceWithTax;
                }
                // Export-controlled goods, the last set. It is handled like the digitally marked
                // set, with entries and total but no operationCode.
                if (s.exportControlProductSet.products.Count > 0)
                {
                    foreach (var wp in s.exportControlProductSet.whProducts)
                    {
                        // Filtered against the export-controlled product lines only.
                        if (s.exportControlProductSet.products.Select(p => p.whProduct.goodId).Contains(wp.goodId))
                        {
                            var whProduct = new WhProduct
                            {
                                Category = wp.Category,
                                IsIgnored = wp.IsIgnored,
                                IsVS = wp.IsVS,
                                productName = wp.productName,
                                whProductName = wp.whProductName,
                                goodId = wp.goodId,
                                quantity = wp.quantity,
                                quantityInLiters = wp.quantityInLiters,
                                containerCount = wp.containerCount,
                                numberOfPacks = wp.numberOfPacks,
                                packageQuantity = wp.packageQuantity,
                                priceIn = wp.priceIn,
                                priceOut = wp.priceOut,
                                priceWithTax = wp.priceWithTax,
                                ndsRate = wp.ndsRate,
                                ndsAmount = wp.ndsAmount,
                                IsContained = wp.IsContained,
                                measureCode = wp.measureCode,
                                truOriginCode = wp.truOriginCode,
                                productionType = wp.productionType,
                                containerCapacity = wp.containerCapacity,
                                tnvedCode = wp.tnvedCode,
                                kpvedCode = wp.kpvedCode,
                                gtinCode = wp.gtinCode,
                                pinCode = wp.pinCode,
                                tnvedProductName = wp.tnvedProductName,
                                spiritPercent = wp.spiritPercent,
                                containerCountInPack = wp.containerCountInPack,
                                quantityInPack = wp.quantityInPack,
                                productId = wp.productId,
                                exciseRate = wp.exciseRate,
                                exciseAmount = wp.exciseAmount,
                                priceWithoutTax = wp.priceWithoutTax
                            };
                            wp.aliases.ToList().ForEach(i =>
                            {
                                if (!whProduct.aliases.Contains(i))
                                {
                                    whProduct.aliases.Add(i);
                                }
                            });

                            whProduct.store = wp.store;

                            whProduct.balances.Clear();
                            wp.balances.ToList().ForEach(b =>
                            {
                                whProduct.balances.Add(b.Clone());
                            });

                            // Goes into the new Snt's export-controlled set.
                            mySntInfo.Snt.exportControlProductSet.whProducts.Add(whProduct);
                        }
                    }

                    // After this line, totalSum holds the sum of the stored totals of every set
                    // that had product lines. Sets with an empty products list add 0.
                    mySntInfo.totalSum += s.exportControlProductSet.totalPriceWithTax;
                }

                // Set only after all ten sets have been copied, so a copy that fails partway never
                // reaches the caller carrying this flag from here.
                mySntInfo.IsNewSnt = true;

                // Replaces the fallback with the finished copy. This is the only point where that
                // happens, so reaching it means every step above succeeded.
                mySnt = mySntInfo;
            }
            catch (Exception ex)
            {
                // Writes the full message and stack trace to the log. The exception is not
                // rethrown, so the caller sees no exception from the copying steps.
                SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                // Shows at most the first 100 characters: a 250-character message is cut to 100,
                // and a 40-character message is shown whole. Math.Min keeps Substring from reading
                // past the end of short messages.
                SessionDataManagerFacade.ShowMessage(ex.Message.Substring(0, Math.Min(100, ex.Message.Length)));
            }

            // Returns either the complete copy or the fallback from the start. Since copy failures
            // stay inside this method, a failure shows up to the caller only as that fallback
            // object.
            return mySnt;
        }
    }
}
