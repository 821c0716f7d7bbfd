/*
 * Pulls PrestaShop data into the warehouse database, either rebuilding the goods groups and goods
 * from the shop catalogue or importing unconfirmed shop orders as sales or orders. GetOrderData
 * drives the run: it loads orders, customers, delivery addresses, products and combination option
 * values through the web-service factories, then saves customers, then addresses, then each order.
 * SaveOrder turns one shop order into a SaleOperation (invoice mode) or an OrderOperation, and
 * saves it either directly or, in SUPTO mode, through SUPTOReceiptPrinted, which needs a printed
 * receipt first. The fields attributeDictionary and operation are shared between these methods, so
 * the loading must finish before the saving starts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Telbebex.Common;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using PrestaShopDataExchange.PrestaShopClient.Entities;
using PrestaShopDataExchange.PrestaShopClient.Factories;
using PrestaShopDataExchange.PrestaShopClient.PrestaShopConnector.Authenticators.OAuth.Extensions;
using TPartner = Telbebex.Common.CommonModule.TPartner;
using GoodPriceGroup = Telbebex.Common.CommonModule.GoodPriceGroup;
using PartnerType = Telbebex.Common.CommonModule.PartnerType;
using TDBAccessType = Telbebex.Common.CommonModule.TDBAccessType;
using TPaymentType = Telbebex.Common.CommonModule.TPaymentType;

namespace PrestaShopDataExchange
{
    public partial class PrestaShopDataExchange : DeviceServer
    {
        /// <summary>
        /// Reads one batch of shop data; with BoolOption1 it rebuilds the catalogue, otherwise it
        /// imports orders. Every failure is logged rather than thrown, so the caller never sees an
        /// exception from here.
        /// </summary>
        private void GetOrderData()
        {
            // Rebuilt on every run; maps each loaded combination id to its first option value id,
            // and SaveOrder reads it to find the option value of an order row.
            attributeDictionary = new Dictionary<int, int>();
            // Fallback order states, used when the option lists below can't be searched: orders in
            // state 1 are read, and saved orders are moved to state 2.
            int orderCantConfirmed = 1;
            int orderConfirmed = 2;

            try
            {
                // The state ids are the ImageIndex of the list item whose text matches the
                // localized option with its semicolons removed; if no item matches, [0] on the
                // empty result throws and the catch keeps the defaults.
                orderCantConfirmed = GlobalData.ListViewOption.Items.Find(LocaleString(OptionList.Replace(";","")),false)[0].ImageIndex;                
                orderConfirmed = GlobalData.ListViewOption1.Items.Find(LocaleString(OptionList1.Replace(";", "")), false)[0].ImageIndex;                
                
            }
            catch (Exception)
            {
                
            }

            try
            {
                // Every factory gets the same shop address and key and an empty third argument;
                // they are built once and reused for the whole run.
                OrderFactory orderFactory = new OrderFactory(HTTPAddress, UserPassword, "");
                CustomerFactory customerFactory = new CustomerFactory(HTTPAddress, UserPassword, "");
                AddressFactory addressFactory = new AddressFactory(HTTPAddress, UserPassword, "");
                CombinationFactory combinationFactory = new CombinationFactory(HTTPAddress, UserPassword, "");
                ProductFactory productFactory = new ProductFactory(HTTPAddress, UserPassword, "");
                ProductOptionValueFactory product_option_valueFactory = new ProductOptionValueFactory(HTTPAddress, UserPassword, "");
                CategoryFactory categoryFactory = new CategoryFactory(HTTPAddress, UserPassword, "");

                // Catalogue mode: no orders are read, and everything below it works on the full
                // product and category lists.
                if (BoolOption1)
                {
                    // Clears all operations and every good and goods group except the one with id
                    // 1, so the groups and goods are rebuilt from the shop alone.
                    GlobalData.ExecuteNonQuery("delete from operations");
                    GlobalData.ExecuteNonQuery("delete from goods where id > 1");
                    GlobalData.ExecuteNonQuery("delete from goodsgroups where id > 1");
                    List<product> productList = productFactory.GetAll();
                    List<category> categories = categoryFactory.GetAll();

                    try
                    {
                        // Read after the deletes, so it holds only the groups that survived them;
                        // a category whose id is already there is skipped below.
                        DataTable groups = db.ExecuteDataset("select ID from goodsgroups").Tables[0];

                        // Running code passed by reference to NewGroupCode for each category,
                        // which can change it between calls.
                        string groupCode = "AAA";
                        // Every description is emptied here, so the test at the end of the next
                        // loop is true for each category and every one goes through NewGroupCode.
                        for (int p = 0; p < categories.Count; p++)
                        {
                            categories[p].description[0].Value = "";
                            categories[p].meta_description[0].Value = "AAA";
                    }
                        for (int p = 0; p < categories.Count; p++)
                        {
                            // Shop id 1, both as a category id and as a parent id, is replaced by
                            // group1ID before the insert, so that category is written under that
                            // id instead.
                            if (categories[p].id.Equals(1))
                                categories[p].id = group1ID;

                            if (categories[p].id_parent.Equals(1))
                                categories[p].id_parent = group1ID;

                            if (string.IsNullOrEmpty(categories[p].description[0].Value))                            
                                NewGroupCode(categories[p], ref groupCode, categories);                            
                        }

                        for (int i = 0; i < categories.Count; i++)
                        {
                            Application.DoEvents();
                            // True for 0, 10, 20 and so on, so the progress message changes once
                            // every ten categories; for example, with 35 categories it shows 0,
                            // 10, 20 and 30 of 35.
                            if (i.ToString("0").EndsWith("0"))
                                ServerMessage = string.Format("Category {0} from {1}", i, categories.Count);
                        // The other loops use the same list, so the id and description changes
                        // made above are what get inserted here.
                        category category = categories[i];
                        try
                        {
                                // A failing Select is only logged, and the category is then
                                // inserted anyway.
                                if (groups.Select("ID = " + category.id).Length != 0)
                            {
                                continue;
                            }
                        }
                        catch (Exception ex)
                        {
                            Logger.RegisterMessage(this, ex.Message);
                        }
                        String Name = category.name[0].Value;

                        try
                        {
                            // IDENTITY_INSERT lets the group keep the shop category id as its own
                            // ID, with the code taken from the description that NewGroupCode set;
                            // a failed insert is logged and the loop goes on.
                            GlobalData.ExecuteNonQuery(@"SET IDENTITY_INSERT GoodsGroups ON
 insert into goodsgroups(id,name,code) values(?,?,?)
 SET IDENTITY_INSERT GoodsGroups OFF", category.id,Name,category.description[0].Value);
                        }
                        catch (Exception ex)
                        {
                            Logger.RegisterMessage(this, ex.Message);
                        }
                    }

                        // GetGoodID is the same call SaveOrder uses to turn a shop product into a
                        // good id; its return value is ignored here.
                        for (int p = 0; p < productList.Count; p++)
                        {
                            GetGoodID(productList[p]);
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.RegisterMessage(this, ex.Message);
                    }
                }
                else
                {

                    // Each loaded order overwrites this id, and it is written back under the same
                    // key after the save loop; with no orders, the stored value is written back
                    // unchanged.
                    string lastOrderId = GlobalData.GetApplicationProperty("PrestaShopLastOrder_" + ServerName, "0");
                    Dictionary<string, string> options = new Dictionary<string, string>();
                    // Only orders whose current_state equals the not-yet-confirmed state are
                    // fetched, in ascending id order, so lastOrderId ends as the id of the last
                    // order in that list.
                    options.Add("current_state", orderCantConfirmed.ToString());
                    List<order> orders = orderFactory.GetByFilter(options, "id_ASC", null);                
                    var customers = new List<customer>();
                    var addresses = new List<address>();
                    var products = new List<product>();
                    var product_option_values = new List<product_option_value>();

                    // The id lists are fetched once; an order whose customer or delivery address
                    // id is missing from them is skipped both here and in the save loop.
                    var customerIDs = customerFactory.GetIds();
                    var addressIDs = addressFactory.GetIds();                
                    var productIDs = productFactory.GetIds();
                    var attributeIDs = combinationFactory.GetIds();

                    // Loading is nested: an order's address is fetched only if its customer
                    // exists, and its rows only if that address exists. A customer or product that
                    // appears in several orders is added again each time, so the lists can hold
                    // repeats.
                    foreach (order order in orders)
                    {
                        Application.DoEvents();
                        lastOrderId = order.id.ToString();
                        if (customerIDs.Contains(Convert.ToInt32(order.id_customer)))
                        {
                            customers.Add(customerFactory.Get(Convert.ToInt32(order.id_customer)));
                            // Counts loaded customer records, repeats included; it is not reset in
                            // this method.
                            customersCount++;
                            if (addressIDs.Contains(Convert.ToInt32(order.id_address_delivery)))
                            {
                                addresses.Add(addressFactory.Get(Convert.ToInt32(order.id_address_delivery)));
                                foreach (order_row order_row in order.associations.order_rows)
                                {
                                    Application.DoEvents();
                                    if (productIDs.Contains(Convert.ToInt32(order_row.product_id)))
                                    {
                                        try
                                        {
                                            products.Add(productFactory.Get(Convert.ToInt32(order_row.product_id)));
                                            productsCount++;
                                            try
                                            {
                                                // A row with a combination records the combination's
                                                // first option value. If the same combination
                                                // appears in a second row, Add throws on the
                                                // existing key and the catch only logs it; the value
                                                // from the first row stays usable.
                                                if (order_row.product_attribute_id > 0)
                                                {
                                                    int product_option_value_id = Convert.ToInt32(combinationFactory.Get(Convert.ToInt32(order_row.product_attribute_id)).associations.product_option_values[0].id);
                                                    attributeDictionary.Add(Convert.ToInt32(order_row.product_attribute_id), product_option_value_id);
                                                    product_option_value product_option_value = product_option_valueFactory.Get(product_option_value_id);
                                                    product_option_values.Add(product_option_value);
                                                }
                                            }
                                            catch (Exception ex)
                                            {
                                                // A failing combination lookup is logged with the
                                                // order reference and id, but the product stays in
                                                // the list.
                                                Logger.RegisterMessage(this, "Order " + order.reference + " " + order.id + ", Product Attribute ID " + order_row.product_attribute_id + "\r\n" + ex.Message);
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            Logger.RegisterMessage(this, "Order " + order.reference + " " + order.id + ", Product ID " + order_row.product_id + "\r\n" + ex.Message);
                                        }
                                    }
                                }                        
                            }
                        }
                    }

                    try
                    {
                        // Partners are reloaded before saving, and a failed reload is ignored.
                        WHPro.partners.Load(true);
                    }
                    catch
                    {
                        
                    }

                    // Customers are saved before addresses because SaveCustomerAddress finds a
                    // partner by the code that SaveCustomer gives a new partner. A repeated
                    // customer finds the partner by e-mail and is saved as an edit.
                    foreach (var customer in customers)
                    {
                        SaveCustomer(customer);
                    }

                    foreach (var address in addresses)
                    {
                        SaveCustomerAddress(address);
                    }

                    // Counts only the orders that were saved and confirmed back to the shop in
                    // this run.
                    ordersCount = 0;
                    foreach (order order in orders)
                    {
                        // Repeats the loading filter, so only orders whose customer and address
                        // were loaded are saved.
                        if (order != null && customerIDs.Contains(Convert.ToInt32(order.id_customer)) && addressIDs.Contains(Convert.ToInt32(order.id_address_delivery)))
                        {
                            // Tests the shared product list of all orders, so any loaded product
                            // lets every remaining order be tried.
                            if (products.Count != 0)
                            {
                                try
                                {
                                    // SaveOrder also returns true when the document already
                                    // exists, so a repeated order is still moved to the confirmed
                                    // state.
                                    if (SaveOrder(order, products, product_option_values))
                                    {
                                        // Moving the order to the confirmed state in the shop
                                        // keeps the state filter above from fetching it again on
                                        // the next run.
                                        order.current_state = orderConfirmed;
                                        orderFactory.Update(order);
                                        ordersCount++;
                                    }
                                }
                                catch(Exception ex)
                                {
                                    // Failures are logged with the whole order as JSON; the loop
                                    // goes on unless the server is in the error state.
                                    Logger.RegisterMessage(this, "Order\r\n" + JsonConvert.SerializeObject(order) + "\r\n" + ex.Message);
                                    // SUPTOReceiptPrinted sets this state when no receipt is
                                    // printed, so later orders are left unconfirmed for a later
                                    // run.
                                    if (ServerActiveState == ServerActiveState.assSWFMError)
                                        break;
                                }
                            }
                        }
                    }
                    // Runs only if nothing thrown in this branch escaped to the outer catch.
                    GlobalData.UpdateProperty("PrestaShopLastOrder_" + ServerName, lastOrderId);
                }

            }
            catch (Exception ex)
            {
                // The outer catch also covers failures while building the factories and fetching
                // orders and ids.
                Logger.RegisterMessage(this,ex);
            }
        }

        /// <summary>
        /// Adds or updates the warehouse partner for a shop customer, matched by e-mail. Customers
        /// without an e-mail or password are skipped, as are all customers when WHPro or its
        /// database, config or partner list is null.
        /// </summary>
        public void SaveCustomer(customer customer)
        {
            if (customer == null) return;
            if (string.IsNullOrEmpty(customer.email)) return;
            if (string.IsNullOrEmpty(customer.passwd)) return;
            if (string.IsNullOrEmpty(customer.id.ToString())) return;

            if (WHPro == null) return;
            if (WHPro.dbApp == null) return;
            if (WHPro.config == null) return;
            if (WHPro.partners == null) return;

            try
            {
                // For SQLite the query is run again in LIMIT form and its result replaces this
                // one.
                object scalar = GlobalData.ExecuteScalar("SELECT TOP 1 ID FROM partners WHERE eMail = ?", customer.email);
                if (WHPro.config.DatabaseType == TDBAccessType.SQLite)
                    scalar = GlobalData.ExecuteScalar("SELECT ID FROM partners WHERE eMail = ? LIMIT 1", customer.email);

                int partnerID;
                // A null or non-numeric result gives 0, which is then used as the partner id.
                if (scalar == null || !int.TryParse(scalar.ToString(), out partnerID))
                {
                    partnerID = 0;
                }

                // When a partner is found, the list is reloaded so that the Find below works on
                // fresh data.
                if (WHPro.partners.Find(partnerID) != Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
                {
                    try
                    {
                        WHPro.partners.Load(true);
                    }
                    catch { }
                }

                // A customer with no partner of that e-mail is added as a new partner; a found one
                // is edited.
                if (WHPro.partners.Find(partnerID) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
                {
                    // Code holds the shop customer id, which is how SaveCustomerAddress finds this
                    // partner later; fields with no shop data get a single space.
                    TPartner newPartner = new TPartner();
                    newPartner.Code = customer.id.ToString();
                    newPartner.Company = customer.company;
                    newPartner.Bulstat = " ";
                    newPartner.Address = " ";
                    newPartner.Phone = " ";
                    newPartner.Fax = " ";
                    newPartner.email = customer.email;
                    newPartner.TaxNo = " ";
                    newPartner.MOL = customer.firstname + " " + customer.lastname;
                    // With no company, the person's name takes the company's place: first name X
                    // and last name Y give Company "X Y", MOL " ", and then Search "X Y" and
                    // DisplayMOL " ".
                    if (StringExtensions.IsNullOrBlank(newPartner.Company))
                    {
                        newPartner.Company = newPartner.MOL;
                        newPartner.MOL = " ";
                    }
                    newPartner.City = " ";
                    newPartner.Search = newPartner.Company;
                    newPartner.DisplayAddress = " ";
                    newPartner.DisplayCompany = " ";
                    newPartner.DisplayCity = " ";
                    newPartner.DisplayPhone = " ";
                    newPartner.DisplayMOL = newPartner.MOL;
                    newPartner.GroupID = -1;
                    newPartner.PriceGroup = GoodPriceGroup.pgLevel1;
                    newPartner.Discount = 0d;
                    newPartner.BankAcct = " ";
                    newPartner.BankCode = " ";
                    newPartner.BankName = " "; ;
                    newPartner.BankVATAcct = " ";
                    newPartner.Type = PartnerType.ctRetailBuyer;
                    newPartner.Note1 = "";
                    newPartner.Note2 = " ";
                    newPartner.IsVeryUsed = true;
                    newPartner.Disabled = false;
                    // The shop password value is stored as the card number, and the edit branch
                    // compares against it.
                    newPartner.CardNumber = customer.passwd;

                    WHPro.partners.Partner = newPartner;
                    // Partner must be assigned before Add, which takes the new partner from it.
                    WHPro.partners.Add(false);

                }
                else
                {
                    TPartner partner = new TPartner();
                    // The new TPartner is replaced at once by the partner the second Find
                    // selected, so all edits apply to that record.
                    partner = WHPro.partners.Partner;
                    // The guards at the top mean the shop e-mail and password are never empty
                    // here, so each is copied whenever it differs.
                    if (string.IsNullOrEmpty(partner.email) || partner.email != customer.email)
                        if (!string.IsNullOrEmpty(customer.email))
                            partner.email = customer.email;
                    if (string.IsNullOrEmpty(partner.CardNumber) || partner.CardNumber != customer.passwd)
                        if (!string.IsNullOrEmpty(customer.passwd))
                            partner.CardNumber = customer.passwd;
                    if (string.IsNullOrEmpty(partner.Note1))
                        partner.Note1 = " ";
                    if (!string.IsNullOrEmpty(customer.company))
                        partner.Company = customer.company;
                    // The joined name always contains the space, so MOL is set from the shop names
                    // even when both are empty.
                    if (!string.IsNullOrEmpty(customer.firstname + " " + customer.lastname))
                        partner.MOL = customer.firstname + " " + customer.lastname;                    
                    WHPro.partners.Partner = partner;
                    WHPro.partners.Edit();
                }
            }
            catch (Exception ex)
            {
                // The log adds the selected partner's company and the customer's e-mail.
                Logger.RegisterMessage(this, ex.Message + "\r\nPartner.Company:" + WHPro.partners.Partner.Company +
                                              "\r\nCustomer e-mail:" + customer.email);
            }
        }

        /// <summary>
        /// Copies the delivery address onto the partner whose code is the shop customer id; if no
        /// partner has that code, nothing is saved.
        /// </summary>
        public void SaveCustomerAddress(address customerAddress)
        {
            // Partners are found by code, which SaveCustomer fills with the shop customer id; the
            // found partner, WHPro.partners.Partner, is edited.
            if (WHPro.partners.Find(customerAddress.id_customer.ToString(), false)
                != Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
            {
                TPartner partner = new TPartner();
                partner = WHPro.partners.Partner;

                // Each field keeps its current value when the shop value is empty, so an address
                // with only a city changes City and DisplayCity and leaves the rest.
                partner.Address = string.IsNullOrEmpty(customerAddress.address1) ? WHPro.partners.Partner.Address : customerAddress.address1;
                partner.TaxNo = string.IsNullOrEmpty(customerAddress.vat_number) ? WHPro.partners.Partner.TaxNo : customerAddress.vat_number;
                // The trimmed test means a name made only of blanks keeps the old MOL.
                partner.MOL = string.IsNullOrEmpty((customerAddress.firstname + " " + customerAddress.lastname).Trim()) ? partner.MOL : customerAddress.firstname + " " + customerAddress.lastname;
                partner.Company = string.IsNullOrEmpty(customerAddress.company) ? partner.Company : customerAddress.company;
                partner.City = string.IsNullOrEmpty(customerAddress.city) ? WHPro.partners.Partner.City : customerAddress.city;
                partner.DisplayAddress = string.IsNullOrEmpty(customerAddress.address2) ? WHPro.partners.Partner.DisplayAddress : customerAddress.address2;
                // The display fields are copied after the updates so they match the new values;
                // DisplayPhone takes Phone, which the address never changes.
                partner.DisplayCompany = partner.Company;
                partner.DisplayCity = partner.City;
                partner.DisplayPhone = partner.Phone;
                partner.DisplayMOL = partner.MOL;
                
                WHPro.partners.Partner = partner;
                WHPro.partners.Edit();
            }
        }

        //Save SUPTO order
        public bool SaveOrder(order order, List<product> products, List<product_option_value> product_option_values)
        {
            // Returns true when the document is saved or already exists; false when saving fails
            // or the operation reports invalid data.
            bool rc = false;
            String SalesNote;

            if (DocumentType == MIOperation.mioInvoice)
            {
                // GetPartner runs before the search, and the partner selected in WHPro.partners is
                // used to start the sale.
                GetPartner(order);

                // When the configured object is not found, object 1 is used.
                if (WHPro.objects.Find(ServerObject, false) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
                    WHPro.objects.Find(1);
                
                // The note stores the order id and reference, for example id 15 and reference R1
                // give "ID:15#Document:R1#", and it serves as the key for finding a sale already
                // imported.
                SalesNote = string.Format("ID:{0}#Document:{1}#", order.id, order.reference);
                // A match counts as success, so the caller confirms the order without saving a
                // second sale.
                if (SaleExist(SalesNote))
                    return true;

                operation = new SaleOperation(WHPro);
                (operation as SaleOperation).Init(WHPro.partners.Partner, WHPro.objects.Object);
                operation.baseOperation.DocDate = DateTime.Now;
                operation.baseOperation.DocNote = SalesNote;
                
                foreach (order_row item in order.associations.order_rows)
                {
                    // The first product with the row's product id; a missing one is logged and the
                    // row is left out of the sale.
                    product product = products.FindLast(delegate(product item0) { return item0.id == item.product_id; });
                    if (product == null)
                    {
                        Logger.RegisterMessage(this, "Product not found!\r\n" + JsonConvert.SerializeObject(item));
                        continue;
                    }
                    int productID = GetGoodID(product);

                    WHPro.goods.Find(productID);

                    // With VATPrice off, the price without tax is used; for example, 12.00 with
                    // tax and 10.00 without gives 10.00.
                    double productPrice = (double)item.unit_price_tax_incl;
                    if (!WHPro.config.VATPrice)
                        productPrice = (double)item.unit_price_tax_excl;
                    double productQuantity = item.product_quantity;

                    string Option1 = "";
                    string Option2 = "";
                    string Option3 = "";

                    // Options are read only when at least one option slot is configured and the
                    // row has a combination.
                    if (!string.IsNullOrEmpty(base.Option1) || !string.IsNullOrEmpty(base.Option2) || !string.IsNullOrEmpty(base.Option3))
                    {
                        if (item.product_attribute_id != 0)
                        {
                            // A combination that was not recorded during loading finds no option
                            // value, and the catches below leave the options empty.
                            product_option_value product_option_value = product_option_values.FindLast(delegate(product_option_value item0) { return attributeDictionary.TryGetValue(Convert.ToInt32(item.product_attribute_id), out int optionValueID) && item0.id == optionValueID; });

                            try
                            {
                                // The option value name is split on '-', with part 0, 1 or 2 going
                                // to Option1, 2 or 3. For "A-B" with all three slots set, Option1
                                // is "A", Option2 is "B", and the missing third part throws, so
                                // Option3 stays empty.
                                if (!string.IsNullOrEmpty(base.Option1))
                                    Option1 = product_option_value.name[0].Value.Split('-')[0];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option2))
                                    Option2 = product_option_value.name[0].Value.Split('-')[1];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option3))
                                    Option3 = product_option_value.name[0].Value.Split('-')[2];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                // With exactly one slot configured, that slot gets the whole name,
                                // so "A-B" with only Option2 set gives "B" from the split and then
                                // "A-B" from here.
                                if (!string.IsNullOrEmpty(base.Option1) && string.IsNullOrEmpty(base.Option2) && string.IsNullOrEmpty(base.Option3))
                                    Option1 = product_option_value.name[0].Value;
                                if (string.IsNullOrEmpty(base.Option1) && !string.IsNullOrEmpty(base.Option2) && string.IsNullOrEmpty(base.Option3))
                                    Option2 = product_option_value.name[0].Value;
                                if (string.IsNullOrEmpty(base.Option1) && string.IsNullOrEmpty(base.Option2) && !string.IsNullOrEmpty(base.Option3))
                                    Option3 = product_option_value.name[0].Value;
                            }
                            catch (Exception ex)
                            {
                                Logger.RegisterMessage(this, ex.Message);
                            }
                        }
                    }

                    // In the wmDBase work method an empty first option becomes "NA".
                    if (WHPro.config.WorkMethod == Telbebex.Setup.Configuration.TWorkMethod.wmDBase && string.IsNullOrEmpty(Option1))
                        Option1 = "NA";

                    // A row that can't be added under its good id is added again as good 1 with
                    // the same quantity, price and options.
                    if (!operation.AddByID(productID, productQuantity, productPrice, Option1, Option2, Option3))
                        operation.AddByID(1, productQuantity, productPrice, Option1, Option2, Option3);
                }
                // The payment covers the whole SumToPay after every row is added. Cash on delivery
                // and cheque are booked as cash, wire transfer as bank, and any other module as
                // ptBank.
                switch (order.module)
                {
                    case "ps_cashondelivery":
                        operation.Payment(TPaymentType.ptCashSumUp, operation.baseOperation.SumToPay);
                        break;
                    case "ps_wirepayment":
                        operation.Payment(TPaymentType.ptBankSumUp, operation.baseOperation.SumToPay);
                        break;
                    case "ps_checkpayment":
                        operation.Payment(TPaymentType.ptCashSumUp, operation.baseOperation.SumToPay);
                        break;
                    default:
                        operation.Payment(TPaymentType.ptBank, operation.baseOperation.SumToPay);
                        break;
                }
            }
            else
            {
                // Turning SUPTO mode off sends every order through the plain Save path below.
                IsSUPTOModeEnabled = false;
                GetPartner(order);

                if (WHPro.objects.Find(ServerObject, false) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
                    WHPro.objects.Find(1);

                SalesNote = string.Format("ID:{0}#Document:{1}#", order.id, order.reference);
                // An existing order with the same note counts as saved.
                if (OrderExist(SalesNote))
                    return true;

                operation = new OrderOperation(WHPro);

                (operation as OrderOperation).Init(WHPro.partners.Partner, WHPro.objects.Object);
                operation.baseOperation.DocDate = DateTime.Now;
                operation.baseOperation.DocNote = SalesNote;

                foreach (order_row item in order.associations.order_rows)
                {
                    // Unlike the sale branch, no missing-product check is made before GetGoodID.
                    product product = products.FindLast(delegate(product item0) { return item0.id == item.product_id; });
                    int productID = GetGoodID(product);

                    WHPro.goods.Find(productID);

                    double productPrice = (double)item.unit_price_tax_incl;
                    if (!WHPro.config.VATPrice)
                        productPrice = (double)item.unit_price_tax_excl;
                    double productQuantity = item.product_quantity;

                    string Option1 = "";
                    string Option2 = "";
                    string Option3 = "";

                    if (!string.IsNullOrEmpty(base.Option1) || !string.IsNullOrEmpty(base.Option2) || !string.IsNullOrEmpty(base.Option3))
                    {
                        if (item.product_attribute_id != 0)
                        {
                            product_option_value product_option_value = product_option_values.FindLast(delegate(product_option_value item0) { return attributeDictionary.TryGetValue(Convert.ToInt32(item.product_attribute_id), out int optionValueID) && item0.id == optionValueID; });

                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option1))
                                    Option1 = product_option_value.name[0].Value.Split('-')[0];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option2))
                                    Option2 = product_option_value.name[0].Value.Split('-')[1];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option3))
                                    Option3 = product_option_value.name[0].Value.Split('-')[2];
                            }
                            catch (Exception ex)
                            {

                            }
                            try
                            {
                                if (!string.IsNullOrEmpty(base.Option1) && string.IsNullOrEmpty(base.Option2) && string.IsNullOrEmpty(base.Option3))
                                    Option1 = product_option_value.name[0].Value;
                                if (string.IsNullOrEmpty(base.Option1) && !string.IsNullOrEmpty(base.Option2) && string.IsNullOrEmpty(base.Option3))
                                    Option2 = product_option_value.name[0].Value;
                                if (string.IsNullOrEmpty(base.Option1) && string.IsNullOrEmpty(base.Option2) && !string.IsNullOrEmpty(base.Option3))
                                    Option3 = product_option_value.name[0].Value;
                            }
                            catch(Exception ex)
                            {
                                Logger.RegisterMessage(this, ex.Message);
                            }
                        }
                    }

                    if (WHPro.config.WorkMethod == Telbebex.Setup.Configuration.TWorkMethod.wmDBase && string.IsNullOrEmpty(Option1))
                        Option1 = "NA";

                    if (!operation.AddByID(productID, productQuantity, productPrice, Option1, Option2, Option3))
                        operation.AddByID(1, productQuantity, productPrice, Option1, Option2, Option3);                    
                }
            }
            // Result of the final save step, false unless one of the saves below succeeds.
            rc = false;
            if (IsSUPTOModeEnabled == false)
            {
                // Even a successful Save is turned into false when the operation reports invalid
                // data, whose column name is shown in a message box.
                if (((WarehouseProOperation)operation).Save() == true)
                {
                    rc = true;
                }

                if (((WarehouseProOperation)operation).InvalidData != null)
                {
                    MessageBox.Show(((WarehouseProOperation)operation).InvalidData.Value.ColumnName);
                    rc = false;
                }
            }
            else
            {
                // In SUPTO mode the operation must validate before anything is printed or saved; a
                // failed check returns false.
                if (((WarehouseProOperation)operation).baseOperation.Validate() == true)
                {
                    if (DocumentType == MIOperation.mioInvoice)
                    {
                        rc = SUPTOReceiptPrinted(ref operation);
                    }
                    else
                    {
                        if (((WarehouseProOperation)operation).Save() == true)
                        {
                            // A unique sale number is made for this server and stored with the
                            // receipt data of the saved operation.
                            var usn = GlobalData.GenerateUSN(ServerName);                                                        
                            usn.SaveUniqueSaleNumberIntoECRReceipts(operation);
                            rc = true;
                        }
                    }
                }
            }
            return rc;
        }

        /// <summary>
        /// Prints a receipt for the operation and saves the operation only after the receipt is
        /// reported as printed; it returns true when both succeed.
        /// </summary>
        private bool SUPTOReceiptPrinted(ref WarehouseProOperation operation0)
        {
            bool result = false;
            CreateReceipt(ref operation0);

            // The receipt is marked with this server's name before the print status is asked for.
            Receipt receipt = new Receipt { CreatorID = ServerName };
            if (GlobalData.ReceiptIsPrinted(ref receipt))
            {
                bool flag = false;
                try
                {
                    // A throwing Save is logged with its stack trace and handled like a failed
                    // save.
                    flag = operation0.Save();
                }
                catch (Exception ex)
                {
                    Logger.RegisterMessage(this, ex.StackTrace);
                }
                if (flag)
                {
                    // On success the unique sale number goes into both the internal log and the
                    // receipt records.
                    receipt.USN.SaveUniqueSaleNumberIntoInternalLog(receipt.USN.USNString, false);
                    receipt.USN.SaveUniqueSaleNumberIntoECRReceipts(operation0);
                    result = true;
                }
                else
                {
                    // A receipt that printed but whose operation failed to save is reported again
                    // as voided.
                    receipt.ReceiptType = MIReceiptType.mirtVoided;
                    receipt.Status = ReceiptStatus.rsReceiptPrinted;
                    GlobalData.ReceiptIsPrinted(ref receipt);
                }
                receipt.Status = ReceiptStatus.rsXMLImported;
                // Invalid data throws even after a successful save. SaveOrder doesn't catch it, so
                // GetOrderData logs it and moves on without confirming the order.
                if (((WarehouseProOperation)operation0).InvalidData.HasValue)
                {
                    throw new Exception(GlobalData.TranslateManager.Localize("OperationSavingError: " + ((WarehouseProOperation)operation0).InvalidData.Value.ColumnName, new string[0]));
                }
            }
            else
            {
                // With no printed receipt, the operation is cleared, the server goes into the
                // error state and stops, and the throw ends SaveOrder. GetOrderData then sees
                // assSWFMError and stops the order loop.
                operation0.Clear();
                ServerMessage = GlobalData.TranslateManager.Localize("ErrorPrintingReceipt", new string[0]);
                ServerActiveState = ServerActiveState.assSWFMError;
                base.StopWorking();
                throw new Exception(ServerMessage);
            }
            return result;
        }
    }
}
