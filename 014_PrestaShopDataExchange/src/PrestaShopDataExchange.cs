/*
 * Pushes the local goods catalog to a PrestaShop shop through its web-service factories, all in
 * one long method. Rows from the local Goods table are loaded into the shared catalog lists. If
 * the Products document type is selected, several passes follow: existing shop products are
 * updated and new ones created in a batch, option combinations are built, percentage discounts are
 * rewritten as specific prices, and stock quantities are synced. Each pass works on in-memory
 * copies of the shop lists, so the shop is re-read after each batch add. The passes communicate
 * through Product.prestashop_id and product.quantity, and images are sent last.
 */
using PrestaShopDataExchange.PrestaShopClient.Entities.AuxEntities;
using PrestaShopDataExchange.PrestaShopClient.Factories;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;


namespace PrestaShopDataExchange
{
    #region Main Class
    /// <summary>
    /// Class implements data exchange process between Telbebex Easy Shop and PrestaShop site
    /// </summary>
    public partial class PrestaShopDataExchange : TelbebexUtilityCenter.DeviceServer
    {
        #region Get Catalog from Telbebex Easy Shop
        /// <summary>
        /// Load catalog from Telbebex Easy Shop onto our class catalog
        /// </summary>
        void SelectGoods()
        {
            // Column names come from base-class settings: GoodsIDField1 becomes sku, MIPrice
            // becomes price, GoodsIDField becomes manufacturer_key, and PriceOut10 becomes
            // discount. The tax rule code and VAT rate come from VATGroups subqueries. A row is
            // skipped when its sku text is '' or ' '. A NULL sku also fails the NOT IN test, so it
            // is skipped too. GroupFilter and usability are appended as raw SQL text, and rows
            // come back ordered by ID so that column 0 is the local product id.
            System.Data.DataSet ds = TelbebexUtilityCenter.GlobalData.ExecuteDataset(
                "SELECT ID AS product_id, Name AS name, " + base.GoodsIDField1.ToString() + @" AS sku, Barcode1 AS ean, " + base.MIPrice.ToString()
                + @" AS price, MinQtty AS minimum, " + base.GoodsIDField.ToString()
                + @" AS manufacturer_key, GroupID AS category_id, Description AS description, NormalQtty AS weight, (SELECT x.Code FROM VATGroups x WHERE x.ID = TaxGroup) AS taxRuleID, (SELECT x.VATValue FROM VATGroups x WHERE x.ID = TaxGroup) AS taxRate, PriceOut10 as discount "
                + @" FROM Goods WHERE (Cast(" + base.GoodsIDField1.ToString() + " as nvarchar)) not in ('',' ') "
                + " AND Goods.GroupID IN " + GroupFilter + usability + " ORDER BY Goods.ID");

            // Decided once up front. When true, the update and create passes also set the
            // product's default category from the catalog category mapping.
            Boolean categoriesChecked = base.DocumentTypesList.Contains(LocaleString("Categories"));

            // Every factory gets the same HTTPAddress and UserPassword. The full shop lists of
            // tags, products and option values are fetched once here and then searched in memory
            // by the passes below.
            ProductFactory productFactory = new ProductFactory(this.HTTPAddress, this.UserPassword, "");
            TagFactory tagFactory = new TagFactory(this.HTTPAddress, this.UserPassword, "");
            List<PrestaShopClient.Entities.tag> tags = tagFactory.GetAll();
            List<PrestaShopClient.Entities.tag> newTags = new List<PrestaShopClient.Entities.tag>();
            List<PrestaShopClient.Entities.product> psProducts = productFactory.GetAll();
            List<PrestaShopClient.Entities.product> newProducts = new List<PrestaShopClient.Entities.product>();


            PrestaShopClient.Factories.taxFactory taxes = new PrestaShopClient.Factories.taxFactory(this.HTTPAddress, this.UserPassword, "");
            List<PrestaShopClient.Entities.tax> existingtaxes = taxes.GetAll();
            PrestaShopClient.Factories.TaxRuleFactory taxRules = new PrestaShopClient.Factories.TaxRuleFactory(this.HTTPAddress, this.UserPassword, "");
            List<PrestaShopClient.Entities.tax_rule> existingTaxRules = taxRules.GetAll();

            PrestaShopClient.Factories.ProductOptionValueFactory optionFactory = new PrestaShopClient.Factories.ProductOptionValueFactory(this.HTTPAddress, this.UserPassword, "");
            List<PrestaShopClient.Entities.product_option_value> productOptionValues = optionFactory.GetAll();

            // When BoolOption3 is set, BoolOption0 is turned off, which stops the combination
            // deletion further down. The id that GetGoodID returns for each shop product is also
            // added to ignoreProductID, so those goods are left out of the catalog loaded next.
            if (BoolOption3)
            {
                BoolOption0 = false;
                for (int i = 0; i < psProducts.Count; i++)
                {
                    ignoreProductID.Add(GetGoodID(psProducts[i]));
                }
            }

            foreach (System.Data.DataRow row in ds.Tables[0].Rows)
            {
                Application.DoEvents();
                // row[0] is the ID column from the query above. Ignored ids never reach
                // catalog.products, so every later pass skips them.
                if (ignoreProductID.Contains(Convert.ToInt32(row[0])) == false)
                {
                    catalog.products.Add(new PrestaShopDataExchange.Product(row));
                    catalog.product_descriptions.Add(new PrestaShopDataExchange.Product_Description(row));
                }
            }
            // Without the Products document type, only the catalog lists are filled and nothing is
            // written to the shop.
            if (!base.DocumentTypesList.Contains(LocaleString("Products")))
            {
                return;
            }

            List<PrestaShopClient.Entities.combination> combinations = new List<PrestaShopClient.Entities.combination>();

            PrestaShopClient.Factories.StockAvailableFactory stockAvailableFactory = new PrestaShopClient.Factories.StockAvailableFactory(this.HTTPAddress, this.UserPassword, "");
            // Stock rows are fetched here so the update pass can sync product-level quantities
            // right after each product update.
            List<PrestaShopClient.Entities.stock_available> stocks = stockAvailableFactory.GetAll();

            // Retries the fetch once and then falls back to an empty list, so the update loop
            // simply does nothing when the shop returns no products.
            if (psProducts == null)
            {
                psProducts = productFactory.GetAll();
            }

            if (psProducts == null)
            {
                psProducts = new List<PrestaShopClient.Entities.product>();
            }

            foreach (PrestaShopClient.Entities.product prod in psProducts)
            {
                // A stored position of 0 is raised to 1 before sorting, and updated products are
                // written back with 1 as well.
                if (prod.position_in_category == 0)
                {
                    prod.position_in_category = 1;
                }
            }

            psProducts.Sort((x, y) => x.position_in_category.CompareTo(1));

            for (int i = 0; i < psProducts.Count; i++)
            {
                Application.DoEvents();
                if (BoolOption0 == false)
                {
                    dt = new DataTable();
                }
                int ind = i;
                PrestaShopClient.Entities.product psProduct = psProducts[ind];
                // Shop products are matched to local goods by equal ids. The create pass keeps
                // this true by giving each new shop product the local product_id as its id. Shop
                // products with no local match are left alone.
                PrestaShopDataExchange.Product product = catalog.products.Find(m => m.product_id == (int)psProduct.id);
                if (product != null)
                {
                    try
                    {
                        ServerMessage = string.Format("Product {0} from {1}, SKU {2}", ind + 1, catalog.products.Count, product.sku);
                        PrestaShopDataExchange.Product_Description product_Description = new Product_Description();
                        // The description found by product_id is handed to FillDescription, which
                        // fills the per-language data the create pass reads from
                        // product.descriptions.
                        product_Description = catalog.product_descriptions.Find(m => m.product_id == (int)psProduct.id);
                        product.FillDescription(product_Description);
                        psProduct.price = (decimal)product.price;
                        psProduct.position_in_category = 1;
                        try
                        {
                            // Find returns null when no manufacturer has this key, and the cast
                            // then throws. The empty catch keeps the shop's current manufacturer
                            // in that case.
                            psProduct.id_manufacturer = (long)catalog.manufacturers.Find(m => m.group_id == product.manufacturer_key).prestashop_id;
                        }
                        catch
                        {

                        }
                        psProduct.minimal_quantity = product.minimum;
                        psProduct.show_price = 1;
                        psProduct.available_for_order = 1;

                        psProduct.id_tax_rules_group = Convert.ToInt32(product.taxRuleID);
                        // A local weight of 0 never overwrites the weight already stored in the
                        // shop.
                        if (product.weight != 0.0)
                        {
                            psProduct.weight = (decimal)product.weight;
                        }

                        try
                        {
                            // Adds the mapped catalog category unless an association with id 1 is
                            // already present. If the associations or the category lookup throw,
                            // the catch sets the default category and adds the association itself.
                            if (psProduct.associations.categories.FindLast(m => m.id == 1) == null)
                                psProduct.associations.categories.Add(new PrestaShopClient.Entities.AuxEntities.category(catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id));
                        }
                        catch (Exception ex)
                        {
                            psProduct.id_category_default = catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id;
                            psProduct.associations.categories.Add(new PrestaShopClient.Entities.AuxEntities.category(catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id));
                        }

                        if (categoriesChecked)
                        {
                            try
                            {
                                psProduct.id_category_default = catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id;
                            }
                            catch
                            {

                            }
                        }
                        try
                        {
                            // A failed update logs the product as JSON plus the exception, then
                            // carries on. The prestashop_id is still recorded and stock is still
                            // synced.
                            productFactory.Update(psProduct);
                        }
                        catch (Exception ex)
                        {
                            TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, Newtonsoft.Json.JsonConvert.SerializeObject(psProduct));
                            TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex);
                        }
                        // Recording prestashop_id here is what makes the create pass find this
                        // product in psProducts and skip it, so no duplicate is added.
                        catalog.products.Find(m => m.product_id == psProduct.id).prestashop_id = Convert.ToInt32(psProduct.id);
                        foreach (PrestaShopClient.Entities.stock_available st in stocks.FindAll(m => m.id_product == psProduct.id))
                        {
                            // The product-level stock row has attribute id 0. With noOptions set,
                            // every stock row of the product gets the base quantity, and only rows
                            // that differ cause an Update call.
                            if (st.id_product_attribute == 0 || noOptions == true)
                            {
                                if (st.quantity != product.quantity)
                                {
                                    st.quantity = product.quantity;
                                    stockAvailableFactory.Update(st);
                                }
                                // With options in use, the catalog quantity is zeroed after
                                // syncing. The later stock pass then writes 0 into this product's
                                // attribute-0 row, and combination rows take the per-option
                                // quantities instead.
                                if (noOptions == false)
                                {
                                    product.quantity = 0;
                                }
                            }

                        }
                    }
                    catch (Exception ex)
                    {
                        TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex.Message);
                    }
                }
            }

            for (int i = 0; i < catalog.products.Count; i++)
            {
                try
                {
                    Application.DoEvents();
                    PrestaShopDataExchange.Product product = catalog.products[i];
                    ServerMessage = string.Format("Product {0} from {1}, SKU {2}", i + 1, catalog.products.Count, product.sku);
                    PrestaShopDataExchange.Product_Description product_Description = new Product_Description();
                    product_Description = catalog.product_descriptions.Find(m => m.product_id == product.product_id);
                    product.FillDescription(product_Description);
                    PrestaShopClient.Entities.product psProduct;
                    if (BoolOption0 == false)
                    {
                        dt = new DataTable();
                    }
                    // Only catalog products whose prestashop_id has no shop match reach the
                    // creation branch. Products updated above are not touched again in this loop.
                    psProduct = psProducts.Find(m => m.id == product.prestashop_id);
                    if (psProduct == null)
                    {
                        psProduct = new PrestaShopClient.Entities.product();
                        psProduct.id = product.product_id;
                        psProduct.price = (decimal)product.price;
                        psProduct.ean13 = product.ean;
                        // The fixed default category 2 is used unless categories are checked and
                        // the catalog lookup succeeds. A failed lookup keeps 2.
                        psProduct.id_category_default = 2;
                        if (categoriesChecked)
                        {
                            try
                            {
                                psProduct.id_category_default = catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id;
                            }
                            catch
                            {

                            }
                        }
                        // Minimal quantity and weight are sent for new products only when
                        // BoolOption4 is set. Otherwise the shop's own defaults apply.
                        if (BoolOption4)
                        {
                            psProduct.minimal_quantity = product.minimum;
                            psProduct.weight = (decimal)product.weight;
                        }
                        psProduct.id_tax_rules_group = Convert.ToInt32(product.taxRuleID);
                        psProduct.reference = product.sku;
                        psProduct.active = 1;
                        psProduct.state = 1;
                        psProduct.id_supplier = 0;
                        psProduct.id_shop_default = 1;
                        psProduct.upc = "";
                        psProduct.unity = "";
                        psProduct.supplier_reference = "";
                        psProduct.location = "";
                        psProduct.quantity_discount = 0;
                        psProduct.redirect_type = "404";
                        psProduct.available_date = "0000-00-00";
                        psProduct.condition = "new";
                        psProduct.visibility = "both";
                        // Both timestamps use the creation moment, for example "2024-01-31
                        // 14:05:09" in yyyy-MM-dd HH:mm:ss form.
                        psProduct.date_add = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                        psProduct.date_upd = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
                        psProduct.position_in_category = 1;
                        try
                        {
                            psProduct.id_manufacturer = (long)catalog.manufacturers.Find(m => m.group_id == product.manufacturer_key).prestashop_id;
                        }
                        catch
                        {
                            // With no manufacturer matching manufacturer_key, the new product gets
                            // manufacturer 0.
                            psProduct.id_manufacturer = 0;
                        }

                        // Each id in langList is mapped through langDict to the key of its
                        // description. The same name fills name, link rewrite and meta title, and
                        // empty fields add no language entry. A missing dictionary key throws,
                        // which the outer catch logs, and the product is skipped.
                        for (int li = 0; li < langList.Count; li++)
                        {
                            if (string.IsNullOrEmpty(product.descriptions.descriptionDict[langDict[langList[li]]].name) == false)
                            {
                                psProduct.AddName(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].name));
                                psProduct.AddLinkRewrite(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].name));
                                psProduct.meta_title.Add(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].name));
                            }
                            if (string.IsNullOrEmpty(product.descriptions.descriptionDict[langDict[langList[li]]].meta_description) == false)
                            {
                                psProduct.meta_description.Add(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].meta_description));
                            }
                            if (string.IsNullOrEmpty(product.descriptions.descriptionDict[langDict[langList[li]]].meta_keyword) == false)
                            {
                                psProduct.meta_keywords.Add(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].meta_keyword));
                            }
                            if (string.IsNullOrEmpty(product.descriptions.descriptionDict[langDict[langList[li]]].description) == false)
                            {
                                psProduct.description.Add(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].description));
                            }
                            if (string.IsNullOrEmpty(product.descriptions.descriptionDict[langDict[langList[li]]].short_description) == false)
                            {
                                psProduct.description_short.Add(new PrestaShopClient.Entities.AuxEntities.language((long)langList[li], product.descriptions.descriptionDict[langDict[langList[li]]].short_description));
                            }
                            try
                            {
                                // Reuses the last existing tag whose name equals this language's
                                // tag text, otherwise creates one through tagFactory.Add and links
                                // the returned id. Any failure in this step is swallowed so the
                                // product is still created without that tag.
                                PrestaShopClient.Entities.tag tag = tags.FindLast(m => m.name.value == product.descriptions.descriptionDict[langDict[langList[li]]].tags);
                                if (tag == null)
                                {
                                    tag = new PrestaShopClient.Entities.tag();
                                    tag.id_lang = langList[li];
                                    tag.name = product.descriptions.descriptionDict[langDict[langList[li]]].tags;
                                    tag = tagFactory.Add(tag);
                                }
                                psProduct.associations.tags.Add(new PrestaShopClient.Entities.AuxEntities.tag((long)Convert.ToInt32(tag.id)));
                            }
                            catch
                            {

                            }
                        }
                        // If no catalog category matches, Find returns null and this line throws.
                        // The outer catch then logs the error and the product is never queued for
                        // creation.
                        psProduct.associations.categories.Add(new PrestaShopClient.Entities.AuxEntities.category(catalog.categories.Find(m => m.category_id == product.category_id).prestashop_id));
                        psProduct.show_price = 1;
                        psProduct.available_for_order = 1;
                        newProducts.Add(psProduct);

                    }
                }
                catch (Exception ex)
                {
                    TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex.Message);
                }
            }

            try
            {
                // All new products are sent in a single batch. On failure, the whole list is
                // logged as JSON with the exception, and the method continues.
                newProducts = productFactory.AddList(newProducts);
            }
            catch (Exception ex)
            {
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, Newtonsoft.Json.JsonConvert.SerializeObject(newProducts));
                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex);
            }
            // A new factory re-reads every shop product, so the passes below see products created
            // by the batch add.
            productFactory = new ProductFactory(this.HTTPAddress, this.UserPassword, "");
            psProducts = productFactory.GetAll();

            PrestaShopClient.Factories.CombinationFactory combinationFactory = new PrestaShopClient.Factories.CombinationFactory(this.HTTPAddress, this.UserPassword, "");
            combinations = combinationFactory.GetAll();

            List<PrestaShopClient.Entities.combination> newComb = new List<PrestaShopClient.Entities.combination>();

            for (int i = 0; i < catalog.products.Count; i++)
            {
                Application.DoEvents();
                PrestaShopDataExchange.Product product = catalog.products[i];
                // Image selection runs for every catalog product here, and the collected images
                // are sent by SendImages at the end.
                SelectProductImages(product);
                if (noOptions == false)
                {

                    ServerMessage = string.Format("Option Values {0} from {1}, Product {2}", i, catalog.products.Count, product.sku);
                    // The shop product is located by matching its id to the local product_id, and
                    // that id is stored as prestashop_id for the lookups below.
                    catalog.products[i].prestashop_id = Convert.ToInt32(psProducts.FindLast(m => m.id == product.product_id).id);
                    product = catalog.products[i];
                    List<PrestaShopDataExchange.Product_Option_Value> product_Option_Values = new List<Product_Option_Value>();
                    product_Option_Values = catalog.product_option_values.FindAll(m => m.product_id == product.product_id);
                    PrestaShopClient.Entities.product psProduct = psProducts.FindLast(m => m.id == product.prestashop_id);
                    // The first combination created for a product becomes the default, unless the
                    // shop already holds combinations for that product id.
                    Boolean defaultInCombinations = true;
                    foreach (PrestaShopDataExchange.Product_Option_Value productOptionValue in product_Option_Values)
                    {
                        try
                        {
                            PrestaShopDataExchange.Option_Value_Description option_value_description = catalog.option_value_descriptions.Find(m => m.option_value_key == productOptionValue.option_value_key);
                            if (option_value_description != null)
                            {
                                // A local option value is matched to a shop option value when the
                                // shop attribute group equals option_key and the shop name equals
                                // the local description name. FindLast takes the last such match.
                                PrestaShopClient.Entities.product_option_value psProductOptionValue = productOptionValues.FindLast(m => m.id_attribute_group == productOptionValue.option_key && m.name.value == option_value_description.name);
                                if (productOptionValue != null)
                                {
                                    PrestaShopClient.Entities.AuxEntities.product_option_value psProductOptionValueID = new PrestaShopClient.Entities.AuxEntities.product_option_value();
                                    psProductOptionValueID.id = Convert.ToInt64(psProductOptionValue.id);
                                    List<PrestaShopClient.Entities.combination> psCombinations = combinations.FindAll(m => m.id_product == (long)product.prestashop_id);
                                    try
                                    {
                                        List<PrestaShopClient.Entities.combination> cbs = combinations.FindAll(m => m.id_product == productOptionValue.product_id);
                                        if (cbs.Count > 0)
                                            defaultInCombinations = false;
                                    }
                                    catch
                                    {

                                    }
                                    // New combinations are only built for products that have none
                                    // yet in the shop, one per option value. Existing combinations
                                    // are instead marked with location "-1" to keep them.
                                    if (psCombinations.Count < 1)
                                    {
                                        PrestaShopClient.Entities.combination psCombination = new PrestaShopClient.Entities.combination();
                                        psCombination.associations.product_option_values.Add(psProductOptionValueID);
                                        psCombination.ean13 = psProduct.ean13;
                                        psCombination.ecotax = psProduct.ecotax;
                                        // The combination is given a price of 0 and copies EAN,
                                        // ecotax, wholesale price, reference and minimal quantity
                                        // from its product.
                                        psCombination.price = 0;
                                        psCombination.wholesale_price = psProduct.wholesale_price;
                                        psCombination.reference = psProduct.reference;
                                        psCombination.id_product = psProduct.id;
                                        psCombination.minimal_quantity = psProduct.minimal_quantity;
                                        if (defaultInCombinations == true)
                                        {
                                            psCombination.default_on = 1;
                                            defaultInCombinations = false;
                                        }
                                        newComb.Add(psCombination);
                                    }
                                    else
                                    {
                                        foreach (PrestaShopClient.Entities.combination productCombination in psCombinations)
                                        {
                                            combinations.Find(m => m.id == productCombination.id).location = "-1";
                                        }
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, Newtonsoft.Json.JsonConvert.SerializeObject(product) + "\r\n" + ex.Message);
                        }
                    }
                }
            }
            // With BoolOption0 set, every combination not marked "-1" above is deleted. This
            // includes all combinations of products that have no local option values or that were
            // skipped.
            if (BoolOption0)
            {
                foreach (PrestaShopClient.Entities.combination cb in combinations)
                {
                    if (!cb.location.Equals("-1"))
                    {
                        combinationFactory.Delete(cb);
                        Application.DoEvents();
                    }
                }
            }

            if (newComb.Count > 0)
            {
                // After the batch add, the full combination list is re-read so the stock pass can
                // match combinations by their shop ids.
                combinations = combinationFactory.AddList(newComb);
                combinations = combinationFactory.GetAll();
            }

            #region Add Specific prices
            SpecificPriceFactory specificPriceFactory = new SpecificPriceFactory(this.HTTPAddress, this.UserPassword, "");
            // Only specific prices with price -1 are loaded. Since new rules are created with that
            // value, the deletions below remove only rules of that shape and leave other specific
            // prices in place.
            List<PrestaShopClient.Entities.specific_price> specificPrices = specificPriceFactory.GetAll().FindAll(l => l.price == -1);
            List<PrestaShopClient.Entities.specific_price> newSpecificPrices = new List<PrestaShopClient.Entities.specific_price>();
            for (int i = 0; i < catalog.products.Count; i++)
            {
                try
                {
                    Application.DoEvents();
                    PrestaShopDataExchange.Product product = catalog.products[i];
                    catalog.products[i].prestashop_id = Convert.ToInt32(psProducts.FindLast(m => m.id == product.product_id).id);
                    product = catalog.products[i];
                    List<PrestaShopClient.Entities.specific_price> specs = specificPrices.FindAll(m => m.id_product == product.prestashop_id);
                    // Every existing -1 rule of the product is deleted before a new one is added,
                    // so repeated runs do not stack discounts.
                    if (specs.Count > 0)
                    {
                        foreach (PrestaShopClient.Entities.specific_price spec in specs)
                        {
                            specificPriceFactory.Delete(spec);
                        }
                    }
                    // A local discount of 0 leaves the product with no -1 rule after the deletions
                    // above.
                    if (product.discount != 0.00)
                    {
                        PrestaShopClient.Entities.specific_price sp = new PrestaShopClient.Entities.specific_price();

                        sp.id_cart = 0;
                        sp.id_country = 0;
                        sp.id_currency = 0;
                        sp.id_customer = 0;
                        sp.id_shop = 1;
                        sp.from_quantity = 1;
                        sp.id_group = 0;
                        sp.id_shop_group = 0;
                        sp.price = -1;
                        sp.reduction_tax = 0;
                        sp.id_product = product.prestashop_id;
                        sp.reduction_type = "percentage";
                        // The local discount is a percent and is stored as a fraction. For
                        // example, 15 gives 15/100.0 = 0.15, and 12.345 gives 0.12345, rounded to
                        // 0.12.
                        sp.reduction = (decimal)Math.Round((product.discount / 100.0), 2);
                        newSpecificPrices.Add(sp);
                    }
                }
                catch (Exception ex)
                {
                    TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex.Message);
                }

            }
            if (newSpecificPrices.Count > 0)
            {
                try
                {
                    // All new discount rules are sent in one batch, and a failure is only logged.
                    specificPriceFactory.AddList(newSpecificPrices);
                }
                catch (Exception ex)
                {
                    TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex.Message);
                }
            }
            #endregion

            #region Load stock info
            // Stock is re-read because products and combinations created above add new stock rows.
            stockAvailableFactory = new PrestaShopClient.Factories.StockAvailableFactory(this.HTTPAddress, this.UserPassword, "");
            stocks = stockAvailableFactory.GetAll();
            List<PrestaShopClient.Entities.stock_available> newStocks = stocks.FindAll(m => m.id_product_attribute != 0);
            #endregion

            for (int i = 0; i < catalog.products.Count; i++)
            {
                try
                {
                    Application.DoEvents();
                    PrestaShopDataExchange.Product product = catalog.products[i];
                    ServerMessage = string.Format("Stock values {0} from {1}, SKU {2}", i + 1, catalog.products.Count, product.sku);
                    List<PrestaShopDataExchange.Product_Option_Value> product_Option_Values = new List<Product_Option_Value>();
                    product_Option_Values = catalog.product_option_values.FindAll(m => m.product_id == product.product_id);
                    foreach (PrestaShopClient.Entities.stock_available stockAvailable in stocks.FindAll(m => m.id_product == product.prestashop_id))
                    {
                        Int32 quantity = 0;
                        // The base quantity is used for the attribute-0 row, or for every row when
                        // noOptions is set. For other rows, quantity starts at 0 and stays 0
                        // unless an option value matches below.
                        if (stockAvailable.id_product_attribute == 0 || noOptions == true)
                        {
                            quantity = product.quantity;
                        }
                        else
                        {
                            foreach (PrestaShopDataExchange.Product_Option_Value productOptionValue in product_Option_Values)
                            {
                                PrestaShopDataExchange.Option_Value_Description option_value_description = catalog.option_value_descriptions.Find(m => m.option_value_key == productOptionValue.option_value_key);
                                if (option_value_description != null)
                                {
                                    PrestaShopClient.Entities.product psProduct = psProducts.FindLast(m => m.id == product.prestashop_id);
                                    PrestaShopClient.Entities.product_option_value psProductOptionValue = productOptionValues.FindLast(m => m.id_attribute_group == productOptionValue.option_key && m.name.value == option_value_description.name);
                                    // A stock row is tied to the combination of the same product
                                    // with the same attribute id. The option's quantity is used
                                    // only when that combination contains the matched shop option
                                    // value, and the last matching option wins.
                                    PrestaShopClient.Entities.combination c = combinations.FindAll(m => m.id_product == stockAvailable.id_product).Find(m => m.id_product_attribute == stockAvailable.id_product_attribute);
                                    if (psProductOptionValue != null && c != null && c.associations.product_option_values.Exists(v => v.id == psProductOptionValue.id))
                                    {
                                        quantity = productOptionValue.quantity;
                                    }
                                }
                            }
                        }
                        // Only changed quantities are sent, and a failed update is logged without
                        // stopping the loop.
                        if (stockAvailable.quantity != quantity)
                        {
                            stockAvailable.quantity = quantity;
                            try
                            {
                                stockAvailableFactory.Update(stockAvailable);
                            }
                            catch (Exception ex)
                            {
                                TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, "Stock available error:" + ex.Message);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    TelbebexUtilityCenter.Managers.Logger.RegisterMessage(this, ex.Message);
                }
            }
            // Runs once all product, combination, price and stock passes are done, after which the
            // extension folders are cleared.
            SendImages();
            ClearExtensionFolders();
        }
        #endregion
    }
    #endregion
}
