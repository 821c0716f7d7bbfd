/*
 * Builds one shop option from the local Goods, Store and Lots tables, read through
 * GlobalData.ExecuteDataset, and writes it to the shop database through OCSelect and OCQuery. The
 * option comes with its values, one product option per good, and per-product option quantities.
 * SelectOptions first fills the shared catalog lists: options, option_values, product_options,
 * product_option_values and their descriptions. In full mode it then empties the shop option
 * tables, calls SendQuery, and takes the write path that OCVersion selects. The steps share the
 * fields ocAnswer, dt and optionID, so the catalog has to be complete before the writes start, and
 * each writing path zeroes product quantities before it adds option quantities to them. OCEscape
 * prepares text for shop SQL, while SqlEscape prepares text for local SQL and DataTable filters.
 */
using System;
using System.Linq;
using System.Data;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers;
using System.Collections.Generic;
using System.Web;
using System.Windows.Forms;

namespace OpenCartDataExchange
{
    public partial class OpenCartDataExchange : DeviceServer
    {
        /// <summary>
        /// Prepares a value for a quoted literal in shop-side SQL. Null gives an empty string.
        /// Anything else goes through ToString, then each backslash is doubled and each single
        /// quote is doubled, so it's a\b becomes it''s a\\b. Doubling quotes adds no backslash, so
        /// running the backslash step first does not touch the quote step's output.
        /// </summary>
        private static string OCEscape(object value)
        {
            if (value == null)
                return "";
            return value.ToString().Replace("\\", "\\\\").Replace("'", "''");
        }

        /// <summary>
        /// Doubles single quotes only, for literals in local SQL sent through
        /// GlobalData.ExecuteDataset and for DataTable.Select filter strings. Backslashes pass
        /// through unchanged. Null gives an empty string, so a null name is filtered as ''.
        /// </summary>
        private static string SqlEscape(string value)
        {
            if (value == null)
                return "";
            return value.Replace("'", "''");
        }

        /// <summary>
        /// Zeroes the shop quantity of every product in the group filter, except ignored ones.
        /// </summary>
        private void ResetProductQuantities()
        {
            // GroupFilter and usability are appended as raw text, so GroupFilter must supply the
            // parenthesised list after IN, and whatever usability holds follows it directly in the
            // WHERE clause.
            foreach (DataRow dataRow in GlobalData.ExecuteDataset("SELECT ID AS product_id FROM Goods WHERE Goods.GroupID IN " + GroupFilter + usability, new object[0]).Tables[0].Rows)
            {
                // Products listed in ignoreProductID keep their shop quantity. Every other product
                // gets its own UPDATE, which means one shop request per product.
                if (!ignoreProductID.Contains(Convert.ToInt32(dataRow[0])))
                    OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = 0 WHERE product_id={0}", dataRow[0].ToString()));
            }
        }

        /// <summary>
        /// Collects one combined option into catalog and writes it to the shop. It runs only when
        /// the Options document type is enabled. The combined option joins Option1 to Option3, so
        /// each product gets one option whose values are combinations of lot, serial number and
        /// location.
        /// </summary>
        private void SelectOptions()
        {
            // sql and optionColumn are reused by every stage below and are reset to empty at the
            // start of each stage.
            string sql = "";
            string optionColumn = "";
            if (!base.DocumentTypesList.Contains(LocaleString("Options")))
            {
                return;
            }

            // IsOptions is set before the IsIndependentOptions test, so it is true on both the
            // separate path and the combined path.
            IsOptions = true;
            // With IsIndependentOptions the whole combined build and write below is skipped, and
            // SelectOptionsSeparate does the work instead.
            if (IsIndependentOptions)
            {
                SelectOptionsSeparate();
                return;
            }

            // The option name joins the non-empty texts of Option1, Option2 and Option3 with '-'.
            // With Option1 'Size', Option2 empty and Option3 'Shelf', the name is 'Size-Shelf'. If
            // all three are empty, the shop lookup below still runs with an empty name, but every
            // later build stage is skipped.
            if (!string.IsNullOrEmpty(base.Option1))
                optionColumn = base.Option1;
            if (!string.IsNullOrEmpty(base.Option2))
            {
                if (optionColumn.Length > 0)
                    optionColumn += "-" + base.Option2;
                else
                    optionColumn = base.Option2;
            }

            if (!string.IsNullOrEmpty(base.Option3))
            {
                if (optionColumn.Length > 0)
                    optionColumn += "-" + base.Option3;
                else
                    optionColumn = base.Option3;
            }

            DataSet dataSet;
            DataTable dataTable = new DataTable();
            try
            {
                // Asks the shop for the option_id of an option_description with exactly this name.
                // The answer is JSON, and its result member is turned into a DataTable. When
                // several rows match, the first row returned wins.
                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(string.Format("SELECT option_id FROM " + base.StringOption0 + "option_description WHERE name = '" + OCEscape(optionColumn) + "'")));
                dataTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                // If no row matches, or if the request or the parsing fails (that case is logged),
                // optionID becomes 111. Every option, value and product option built below then
                // carries that ID.
                if (dataTable.Rows.Count > 0)
                    optionID = Convert.ToInt32(dataTable.Rows[0][0]);
                else
                    optionID = 111;
            }
            catch (Exception e)
            {
                Logger.RegisterMessage(this, "optionID = 111: " + e.Message);
                optionID = 111;
            }

            // optionColumn is non-empty exactly when at least one of Option1 to Option3 is set,
            // and only then is the option row built.
            if (!string.IsNullOrEmpty(optionColumn))
            {
                // TOP 1 over Goods yields a single row carrying the constant option_id, the type
                // 'select' and the joined name. If Goods has no row with ID > 0, nothing is
                // returned and catalog.options gets no option at this step.
                sql = AddQuery(sql, " SELECT TOP 1 " + optionID.ToString("0") + " AS option_id, 'select' AS type, '" + SqlEscape(optionColumn) + "' AS name FROM Goods WHERE goods.ID > 0");
                dataSet = GlobalData.ExecuteDataset(sql, new object[0]);
                foreach (DataRow dataRow in dataSet.Tables[0].Rows)
                {
                    catalog.options.Add(new Option(dataRow));
                    catalog.option_descriptions.Add(new Option_Description(dataRow));
                }
            }

            // In the second stage optionColumn becomes a local SQL expression over the Lot,
            // SerialNo and Location columns. Which columns go in depends only on which of Option1
            // to Option3 are set, not on their text. With Option1 and Option3 set, the expression
            // is Lot + '-' + Location, so a stock row with lot L7 at location A2 yields the value
            // name L7-A2.
            sql = "";
            optionColumn = "";
            if (!string.IsNullOrEmpty(base.Option1))
                optionColumn = "Lot";
            if (!string.IsNullOrEmpty(base.Option2))
                optionColumn = optionColumn.Length == 0 ? "SerialNo" : optionColumn + " + '-' + SerialNo";
            if (!string.IsNullOrEmpty(base.Option3))
                optionColumn = optionColumn.Length == 0 ? "Location" : optionColumn + " + '-' + Location";

            if (!string.IsNullOrEmpty(optionColumn))
            {
                // When objectsGroupsList is set, only stock held by objects in the groups of
                // objectsGroupsIDList counts. That list is wrapped as (0...0), so a value such as
                // ',3,5,' reads (0,3,5,0). Both queries keep only stock rows with Qtty > 0 and
                // goods inside GroupFilter.
                if (!string.IsNullOrEmpty(this.objectsGroupsList))
                {
                    sql = AddQuery(sql, " SELECT DISTINCT " + optionID.ToString("0") + " AS option_id, " + optionColumn +
                        " AS name, LotOrder, GoodID, ObjectID, LotID, Store.ID as StoreID FROM Store, Lots, Goods WHERE Store.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + this.objectsGroupsIDList + "0)) AND Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + this.usability);
                }
                else
                {
                    sql = AddQuery(sql, " SELECT DISTINCT " + optionID.ToString("0") + " AS option_id, " + optionColumn +
                        " AS name, LotOrder, GoodID, ObjectID, LotID, Store.ID as StoreID FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + this.usability);
                }
                dataSet = GlobalData.ExecuteDataset(sql, new object[0]);
                DataTable optionsValues = new DataTable();
                try
                {
                    // Loads the value names this option already has in the shop, so that matching
                    // values keep their shop IDs. If the load fails, optionsValues stays an empty
                    // table and each value keeps the ID its constructor gave it.
                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(string.Format("SELECT option_value_id, language_id, option_id, name FROM " + base.StringOption0 +  "option_value_description WHERE option_id = " + optionID.ToString("0"))));
                    optionsValues = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                }
                catch (Exception e)
                {
                    Logger.RegisterMessage(this, e.Message);
                }

                // Each distinct stock row yields at most one option value. A row whose name or ID
                // is already in the catalog is skipped further down.
                foreach (DataRow dataRow in dataSet.Tables[0].Rows)
                {
                    try
                    {
                        // DoEvents lets the Windows Forms window process its messages during these
                        // long loops. The same call is repeated in each loop below.
                        Application.DoEvents();

                        Option_Value option_value = new Option_Value(dataRow);

                        // A value whose name already exists in the shop takes over that row's
                        // option_value_id and option_id. The Rows.Count test avoids calling Select
                        // on a table built from an empty answer, which may have no name column.
                        // Quotes in the name are doubled for the filter expression.
                        DataRow[] rows = (optionsValues.Rows.Count > 0) ? optionsValues.Select("name = '" + SqlEscape(option_value.name) + "'") : new DataRow[0];
                        if (rows.Length > 0)
                        {
                            option_value.option_value_id = Convert.ToInt32(rows[0]["option_value_id"]);
                            option_value.option_id = Convert.ToInt32(rows[0]["option_id"]);
                        }

                        // Skips a value when catalog.option_values already holds one with the same
                        // name or the same option_value_id. Two stock rows that give the same lot
                        // in two stores therefore produce one option value, and the first row seen
                        // wins.
                        if (catalog.option_values.FindAll(item => item.name == option_value.name).Count > 0 ||
                            catalog.option_values.FindAll(item => item.option_value_id == option_value.option_value_id).Count > 0)
                            continue;

                        // sqlExt records the local SQL expression the value name was built from.
                        option_value.sqlExt = optionColumn;
                        catalog.option_values.Add(option_value);

                        // The description is built from the same row and gets the option_value_id
                        // settled above, which may be the shop's ID from the name match. This
                        // keeps the value and its description linked by ID.
                        Option_Value_Description option_value_description = new Option_Value_Description(dataRow);
                        option_value_description.option_value_id = option_value.option_value_id;
                        catalog.option_value_descriptions.Add(option_value_description);

                    }
                    catch (Exception e)
                    {
                        // A failing row is logged with its fields joined by ';' and skipped, and
                        // the loop continues with the next row.
                        String[] arr = new string[dataRow.ItemArray.Length];
                        for (int i = 0; i < dataRow.ItemArray.Length; i++)
                        {
                            arr[i] = dataRow.ItemArray[i].ToString();
                        }
                        Logger.RegisterMessage(this, e.Message + string.Join(";", arr));
                    }

                }
                // Values are sorted by name with string.CompareTo, which is culture-sensitive, and
                // then numbered from 1 in that order. Names L2-A, L1-B and L1-A get sort_order 3,
                // 2 and 1.
                catalog.option_values.Sort(delegate(Option_Value item, Option_Value item1)
                {
                    return item.name.CompareTo(item1.name);
                });

                for (int j = 0; j < catalog.option_values.Count; j++)
                    catalog.option_values[j].sort_order = j + 1;
            }

            // The third stage quotes the column names, so the expression is a constant string
            // rather than per-row data. With Option1 and Option3 set, it evaluates to
            // 'Lot-Location' for every product, and that text becomes each product option's value.
            sql = "";
            optionColumn = "";
            if (!string.IsNullOrEmpty(base.Option1))
                optionColumn = "'Lot'";
            if (!string.IsNullOrEmpty(base.Option2))
                optionColumn = optionColumn.Length == 0 ? "'SerialNo'" : optionColumn + " + '-' + 'SerialNo'";
            if (!string.IsNullOrEmpty(base.Option3))
                optionColumn = optionColumn.Length == 0 ? "'Location'" : optionColumn + " + '-' + 'Location'";

            if (!string.IsNullOrEmpty(optionColumn))
            {
                // Creates one product_option per good in the filter, with product_option_id =
                // 1000000 + Id, so good 42 gets 1000042. The option value query below uses the
                // same formula, which ties each product's values to its product option by ID.
                sql = AddQuery(sql, " SELECT DISTINCT (1000000 + Id) AS product_option_id, Id AS product_id, " + optionID.ToString("0") + " AS option_id, " + optionColumn + " AS option_value FROM Goods WHERE Goods.GroupID in " + GroupFilter + this.usability);

                dataSet = GlobalData.ExecuteDataset(sql, new object[0]);
                foreach (DataRow dataRow in dataSet.Tables[0].Rows)
                {
                    // Column 1 is product_id, and ignored products get no product option.
                    if (!ignoreProductID.Contains(Convert.ToInt32(dataRow[1])))
                        catalog.product_options.Add(new Product_Option(dataRow));
                }
            }

            sql = "";

            optionColumn = "";

            // Each of Lot, SerialNo or Location that is selected is added both to the option_value
            // expression and to the GROUP BY. Grouped SQL requires every non-aggregated column of
            // the select to be listed there.
            string sqlGroupby = " GROUP BY GoodID, LotOrder, LotID, ObjectID, Store.ID";
            if (!string.IsNullOrEmpty(base.Option1))
            {
                optionColumn = "Lot";
                sqlGroupby += ",Lot";
            }
            if (!string.IsNullOrEmpty(base.Option2))
            {
                optionColumn = optionColumn.Length == 0 ? "SerialNo" : optionColumn + " + '-' + SerialNo";
                sqlGroupby += ",SerialNo";
            }
            if (!string.IsNullOrEmpty(base.Option3))
            {
                optionColumn = optionColumn.Length == 0 ? "Location" : optionColumn + " + '-' + Location";
                sqlGroupby += ",Location";
            }

            if (!string.IsNullOrEmpty(optionColumn))
            {
                if (!string.IsNullOrEmpty(this.objectsGroupsList))
                {
                    // Each row is one stock group, with its summed Qtty as quantity.
                    // product_option_value_id and option_value_id are selected as 0 and price as
                    // 0. The object-group filter matches the value-name query above, so the
                    // quantities come from the same stock as the names.
                    sql = AddQuery(sql, " SELECT DISTINCT 0 AS product_option_value_id, 1000000 + GoodId AS product_option_id, GoodId AS product_id, " + optionID.ToString("0") + " AS option_id, " + optionColumn +
                        " AS option_value, 0 AS option_value_id, SUM(Qtty) as quantity, 0 AS price, LotOrder, GoodID, ObjectID, LotID, Store.ID as StoreID FROM Store, Lots, Goods WHERE Store.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + this.objectsGroupsIDList + "0)) AND Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + this.usability + sqlGroupby);
                }
                else
                {
                    sql = AddQuery(sql, " SELECT DISTINCT 0 AS product_option_value_id, 1000000 + GoodId AS product_option_id, GoodId AS product_id, " + optionID.ToString("0") + " AS option_id, " + optionColumn +
                        " AS option_value, 0 AS option_value_id, SUM(Qtty) as quantity, 0 AS price, LotOrder, GoodID, ObjectID, LotID, Store.ID as StoreID FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + this.usability + sqlGroupby);
                }

                dataSet = GlobalData.ExecuteDataset(sql, new object[0]);
                foreach (DataRow dataRow in dataSet.Tables[0].Rows)
                {
                    // Column 2 is product_id, and rows of ignored products are left out.
                    if (!ignoreProductID.Contains(Convert.ToInt32(dataRow[2])))
                        catalog.product_option_values.Add(new Product_Option_Value(dataRow));
                }

                // The query returns one row per stock group, so the same product and value can
                // come back several times. This step merges them into one row that holds their
                // summed quantity.
                List<Product_Option_Value> newproduct_option_values = new List<Product_Option_Value>();

                // Each pass works on the item at index 0. FindAll gathers every item with the same
                // product_id_ex and option_value, including that item. Their quantities are summed
                // onto it. RemoveAll then deletes the whole group, and i-- cancels the i++, so the
                // next pass reads index 0 again. Rows (5,'L1-A',3), (5,'L1-A',2) and (5,'L2-A',1)
                // become (5,'L1-A',5) and (5,'L2-A',1), in first-seen order. The loop ends when
                // the list is empty.
                for (int i = 0; i < catalog.product_option_values.Count; i++)
                {
                    Product_Option_Value product_option_value = catalog.product_option_values[i];

                    List<Product_Option_Value> values = catalog.product_option_values.FindAll(item => item.product_id_ex == product_option_value.product_id_ex && item.option_value == product_option_value.option_value);
                    double qty = 0;
                    if (values.Count > 0) values.ForEach(item => qty += item.quantity);
                    catalog.product_option_values.RemoveAll(item => item.product_id_ex == product_option_value.product_id_ex && item.option_value == product_option_value.option_value);

                    product_option_value.quantity = qty;
                    newproduct_option_values.Add(product_option_value);

                    i--;
                }
                // The merged list replaces the catalog list. Each kept object is the first of its
                // group, so its other fields come from that row.
                catalog.product_option_values.Clear();
                catalog.product_option_values.AddRange(newproduct_option_values);
            }

            if (!this.IsOnlyUpdate && !this.IsOnlyNewProducts)
                switch (this.OCVersion)
                {
                    case "1.4.9.1":
                        OCQuery("DELETE FROM " + base.StringOption0 + "product_option");
                        OCQuery("DELETE FROM " + base.StringOption0 + "product_option_value");
                        OCQuery("DELETE FROM " + base.StringOption0 + "product_option_value_description");
                        break;
                    case "1.4.9.3":
                        break;
                    default:
                        // The table name is quoted with backticks because OPTION is an SQL
                        // keyword. The other table names need no quoting.
                        OCQuery("DELETE FROM `" + base.StringOption0 + "option`");
                        OCQuery("DELETE FROM " + base.StringOption0 + "option_description");
                        OCQuery("DELETE FROM " + base.StringOption0 + "option_value");
                        OCQuery("DELETE FROM " + base.StringOption0 + "option_value_description");
                        OCQuery("DELETE FROM " + base.StringOption0 + "product_option");
                        OCQuery("DELETE FROM " + base.StringOption0 + "product_option_value");
                        break;
                }

            // SendQuery runs after the deletes and before any of the version-specific writes
            // below.
            SendQuery();

            switch (this.OCVersion)
            {
                case "1.4.9.1":
                    {
                        // In this layout each option value becomes a product_option_value row,
                        // keyed by option_value_id and option_id, that carries image and
                        // sort_order.
                        for (Int32 i = 0; i < catalog.option_values.Count; i++)
                        {
                            Application.DoEvents();

                            Option_Value option_value = catalog.option_values[i];

                            // dt is a shared field. In full mode the tables were emptied above, so
                            // a fresh empty dt sends every value to the insert. In the update
                            // modes the shop is asked row by row, one request per value.
                            if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                dt = (new DataTable());
                            else
                            {
                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                    String.Format("SELECT product_option_value_id FROM " + base.StringOption0 + "product_option_value WHERE product_option_value_id = {0} AND product_option_id = {1}", option_value.option_value_id, option_value.option_id)));
                                dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                            }
                            // A row that already exists is left untouched; only missing rows are
                            // inserted.
                            if (dt.Rows.Count <= 0)
                            {
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option_value(product_option_value_id, product_option_id, image, sort_order) VALUES({0},{1},'{2}',{3})", option_value.option_value_id, option_value.option_id, OCEscape(option_value.image), option_value.sort_order));
                            }
                        }

                        // Product options are written here with only product_option_id and
                        // product_id.
                        for (Int32 i = 0; i < catalog.product_options.Count; i++)
                        {
                            Application.DoEvents();
                            Product_Option product_option = catalog.product_options[i];

                            // This check depends on IsOnlyUpdate alone, so with IsOnlyNewProducts
                            // every product option goes to the insert without a lookup.
                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                    String.Format("SELECT product_option_id FROM " + base.StringOption0 + "product_option WHERE product_option_id ={0} AND product_id ={1}", product_option.product_option_id, product_option.product_id, product_option.option_id, product_option.option_value)));
                                dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                            }
                            if (dt.Rows.Count <= 0)
                            {
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option(product_option_id, product_id) VALUES({0},{1})", product_option.product_option_id, product_option.product_id, product_option.option_id, product_option.option_value, product_option.required));

                            }
                        }

                        // The additive product update below starts from 0.
                        ResetProductQuantities();

                        // Each merged value is written with its summed quantity and then added to
                        // its product's quantity.
                        for (Int32 i = 0; i < catalog.product_option_values.Count; i++)
                        {
                            Application.DoEvents();
                            // Progress is posted when the index ends in 0, so at 0, 10, 20 and so
                            // on.
                            if (i.ToString("0").EndsWith("0"))
                                this.ServerMessage = String.Format("Option {0} from {1}", i, catalog.product_option_values.Count);

                            Product_Option_Value product_option_value = catalog.product_option_values[i];

                            // With IsOnlyUpdate, the shop row is looked up by value ID, product
                            // option ID and product ID. Without it, every value is inserted.
                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                    String.Format("SELECT product_option_value_id FROM " + base.StringOption0 + "product_option_value WHERE product_option_value_id = {0} AND product_option_id = {1} AND product_id={2}", product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id)));
                                dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                            }

                            // A found row gets only its quantity changed. subtract, price and
                            // price_prefix are written only on insert.
                            if (dt.Rows.Count > 0)
                            {
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0} AND product_option_id = {1} AND product_id={2}", product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, product_option_value.price_prefix, product_option_value.points, product_option_value.points_prefix, product_option_value.weight, product_option_value.weight_prefix));
                            }
                            else
                            {
                                // price_prefix is the only quoted text column in this insert,
                                // which is why it alone goes through OCEscape.
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,quantity,subtract,price,price_prefix) VALUES({0},                {1},            {2},           {5},    {6},    {7},    '{8}')", product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, OCEscape(product_option_value.price_prefix), product_option_value.points, product_option_value.points_prefix, product_option_value.weight, product_option_value.weight_prefix));
                            }

                            // Adds to the product quantity, not replacing it. The reset above has
                            // set it to 0, so the product ends with the sum of its option values.
                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = quantity + {0} WHERE product_id = {1}", product_option_value.quantity, product_option_value.product_id));

                            // The description is found by option_value_id. When none matches, this
                            // value gets no description rows.
                            Option_Value_Description option_value_description = catalog.option_value_descriptions.Find(item => item.option_value_id == product_option_value.option_value_id);
                            if (option_value_description != null)
                            {
                                // Languages are walked from index 1, so langList[0] gets no
                                // description here. langDict maps each language ID to its key in
                                // descriptionDict. A missing key throws inside the try, and the
                                // error is logged before the loop moves to the next language.
                                for (int j = 1; j < langList.Count; j++)
                                {
                                    try
                                    {
                                        // Here IsOnlyNewProducts also leads to a lookup, whereas
                                        // above only IsOnlyUpdate does. Each lookup is its own
                                        // shop request per value and language.
                                        if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                            dt = (new DataTable());
                                        else
                                        {
                                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                                String.Format("SELECT product_option_value_id FROM " + base.StringOption0 + "product_option_value_description WHERE product_option_value_id = {0} AND language_id = {1} AND product_id = {2}", option_value_description.option_value_id, langList[j], product_option_value.product_id)));
                                            dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                        }
                                        // An existing description is renamed only when the new
                                        // name is not blank after Trim, so a blank name never
                                        // overwrites a stored one. A missing row is inserted even
                                        // when the name is empty.
                                        if (dt.Rows.Count > 0)
                                        {
                                            if (string.IsNullOrEmpty(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name.Trim()))
                                                continue;
                                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value_description SET name = '{3}' WHERE product_option_value_id = {0} AND language_id = {1} AND product_id = {2}", option_value_description.option_value_id, langList[j], product_option_value.product_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        else
                                        {
                                            OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option_value_description(product_option_value_id, language_id, product_id, name) VALUES({0},{1},{2},'{3}')", option_value_description.option_value_id, langList[j], product_option_value.product_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        Logger.RegisterMessage(this, e.Message + "\r\noption_value_description1");
                                    }
                                }
                            }

                        }
                    }
                    break;
                // These versions fall into the default branch of the delete switch above, so in
                // full mode all six option tables were cleared before this path runs.
                case "2.0.0.0":
                case "2.0.1.0":
                case "2.0.1.1":
                case "2.0.2.0":
                case "2.0.3.1":
                case "2.1.0.1":
                case "2.1.0.2":
                case "2.1.0.8":
                case "2.2.0.0":
                case "2.3.0.2":
                case "3.0.2.0":
                case "3.0.3.2":
                case "3.0.3.3":
                case "3.0.3.6":
                case "3.0.3.7":
                case "3.0.3.8":
                case "4.0.2.3":
                    {
                        #region Secondary

                        // Loads the shop rows for this option_id once per table. The loops below
                        // can then test existence in memory with DataTable.Select instead of
                        // sending one request per item.
                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_id FROM `" + base.StringOption0 + "option` WHERE option_id = " + optionID.ToString("0"))));
                        DataTable optionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_id, language_id FROM " + base.StringOption0 + "option_description WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_descriptionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_value_id, option_id FROM " + base.StringOption0 + "option_value WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_valueTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_value_id, language_id, option_id, name FROM " + base.StringOption0 + "option_value_description WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_value_descriptionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT product_option_id, product_id, option_id FROM " + base.StringOption0 + "product_option WHERE option_id = " + optionID.ToString("0"))));
                        DataTable product_optionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        // product_option_value is read in pages of 1000 rows with LIMIT offset,
                        // count. Page i starts at row i * 1000, so page 3 starts at row 3000. At
                        // most 2000 pages, or 2,000,000 rows, are read, and the loop stops at the
                        // first empty page. ServerActiveState shows Processing while paging and is
                        // set back to Running after it.
                        DataTable product_option_valueTable = null;
                        try
                        {
                            Int32 limit = 1000;
                            this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Processing;

                            for (Int32 i = 0; i < 2000; i++)
                            {
                                Application.DoEvents();
                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                String.Format("SELECT product_option_value_id, product_option_id, product_id, option_id, option_value_id FROM " + base.StringOption0 + "product_option_value WHERE option_id = " + optionID.ToString("0") + " LIMIT {0}, {1}", i * limit, limit)));
                                DataTable product_option_valueTable1 = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                if (product_option_valueTable1.Rows.Count == 0)
                                    break;
                                Logger.RegisterMessage(this, "Product options values " + product_option_valueTable1.Rows.Count.ToString() + " records read!");
                                // The first page is deserialized again into a table of its own,
                                // which fixes the column layout. Later pages are appended row by
                                // row through ItemArray, so their columns must come back in the
                                // same order.
                                if (product_option_valueTable == null)
                                    product_option_valueTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                else
                                    foreach (DataRow row in product_option_valueTable1.Rows)
                                        product_option_valueTable.Rows.Add(row.ItemArray);
                            }
                            this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Running;
                            // If no page had rows, an empty table takes the place of null.
                            if (product_option_valueTable == null)
                                product_option_valueTable = new DataTable();
                        }
                        catch (Exception e)
                        {
                            // A failure while paging is logged and ends the paging. Whatever pages
                            // were read before the failure stay in the table.
                            Logger.RegisterMessage(this, e.Message);
                        }

                        // Options are inserted only when missing, and an existing option row is
                        // not updated.
                        for (int i = 0; i < catalog.options.Count; i++)
                        {
                            Application.DoEvents();
                            Option option = catalog.options[i];

                            if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                dt = (new DataTable());
                            else
                            {
                                // Select() with no filter first tests for rows, and the column
                                // filter runs only on a non-empty table, because a table built
                                // from an empty JSON answer can lack the filtered column. A hit is
                                // copied into a clone of the table only so that dt.Rows.Count
                                // reports it. On a miss, dt may still hold the previous item's
                                // hit, so it is cleared. Every in-memory lookup below follows this
                                // pattern.
                                DataRow[] rows = optionTable.Select();
                                if (rows.Length > 0)
                                    rows = optionTable.Select("option_id = '" + option.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = optionTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }
                            // Inserts only on a miss. In full mode dt is empty, so every option is
                            // inserted.
                            if (dt.Rows.Count <= 0)
                            {
                                OCQuery(String.Format("INSERT INTO `" + base.StringOption0 + "option`(option_id, type, sort_order) VALUES ({0},'{1}',{2})", option.option_id, OCEscape(option.type), option.sort_order), true);
                            }

                            // The option's description is found by option_id and written per
                            // language from index 1, with the same lookup rule as the option
                            // itself.
                            Option_Description option_Description = catalog.option_descriptions.Find(item => item.option_id == option.option_id);
                            if (option_Description != null)
                            {
                                for (int j = 1; j < langList.Count; j++)
                                {
                                    try
                                    {
                                        if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                            dt = (new DataTable());
                                        else
                                        {
                                            DataRow[] rows = option_descriptionTable.Select();
                                            if (rows.Length > 0)
                                                rows = option_descriptionTable.Select("option_id = '" + option_Description.option_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "'");
                                            if (rows.Length > 0)
                                            {
                                                dt = option_descriptionTable.Clone();
                                                dt.Rows.Add(rows[0].ItemArray);
                                            }
                                            else
                                                dt.Rows.Clear();
                                        }
                                        if (dt.Rows.Count > 0)
                                        {
                                            if (string.IsNullOrEmpty(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name))
                                                continue;
                                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "option_description SET name = '{2}' WHERE option_id = {0} AND language_id = {1}", option_Description.option_id, langList[j], OCEscape(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        else
                                        {
                                            OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_description(option_id, language_id, name) VALUES ({0},{1},'{2}')", option_Description.option_id, langList[j], OCEscape(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name)), true);
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        Logger.RegisterMessage(this, e.Message + "\r\noption_description2");
                                    }
                                }
                            }
                        }

                        // Option values are inserted into option_value when missing. Then one
                        // description per language is written, matched by value ID, language and
                        // option_id.
                        for (int i = 0; i < catalog.option_values.Count; i++)
                        {
                            Application.DoEvents();
                            Option_Value option_value = catalog.option_values[i];

                            if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                dt = (new DataTable());
                            else
                            {
                                DataRow[] rows = option_valueTable.Select();
                                if (rows.Length > 0)
                                    rows = option_valueTable.Select("option_value_id = '" + option_value.option_value_id.ToString("0") + "' AND option_id = '" + option_value.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = option_valueTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }
                            if (dt.Rows.Count <= 0)
                            {
                                // image and sort_order are written only on insert. Existing rows
                                // therefore get a new sort order only in full mode, where the
                                // tables were emptied first.
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_value(option_value_id, option_id, image, sort_order) VALUES({0},{1},'{2}',{3})", option_value.option_value_id, option_value.option_id, OCEscape(option_value.image), option_value.sort_order));
                            }
                            // Descriptions are matched to the value by option_value_id, and a
                            // value without one gets no description rows.
                            Option_Value_Description option_value_description = catalog.option_value_descriptions.Find(item => item.option_value_id == option_value.option_value_id);
                            if (option_value_description != null)
                            {
                                for (int j = 1; j < langList.Count; j++)
                                {
                                    try
                                    {
                                        if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                            dt = (new DataTable());
                                        else
                                        {
                                            DataRow[] rows = option_value_descriptionTable.Select();
                                            if (rows.Length > 0)
                                                rows =
                                                    option_value_descriptionTable.Select(
                                                        "option_value_id = '" + option_value_description.option_value_id.ToString("0") + "' AND language_id = '" +
                                                        langList[j].ToString("0") + "' AND option_id = '" +
                                                        option_value_description.option_id.ToString("0") + "'");
                                            if (rows.Length > 0)
                                            {
                                                dt = option_value_descriptionTable.Clone();
                                                dt.Rows.Add(rows[0].ItemArray);
                                            }
                                            else
                                                dt.Rows.Clear();

                                        }
                                        // As with option descriptions, an empty name leaves an
                                        // existing row unchanged, while a missing row is inserted.
                                        if (dt.Rows.Count > 0)
                                        {
                                            if (string.IsNullOrEmpty(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name))
                                                continue;
                                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "option_value_description SET name = '{3}' WHERE option_value_id = {0} AND language_id = {1} AND option_id = {2}", option_value_description.option_value_id, langList[j], option_value_description.option_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        else
                                        {
                                            OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_value_description(option_value_id, language_id, option_id, name) VALUES({0},{1},{2},'{3}')", option_value_description.option_value_id, langList[j], option_value_description.option_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        Logger.RegisterMessage(this, e.Message + "\r\noption_value_description3");
                                    }
                                }
                            }
                        }

                        for (int i = 0; i < catalog.product_options.Count; i++)
                        {
                            Application.DoEvents();
                            Product_Option product_option = catalog.product_options[i];

                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                DataRow[] rows = product_optionTable.Select();
                                if (rows.Length > 0)
                                    rows =
                                        product_optionTable.Select(
                                            "product_option_id = '" + product_option.product_option_id.ToString("0") + "' AND product_id = '" +
                                            product_option.product_id.ToString("0")
                                            + "' AND option_id = '" + product_option.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = product_optionTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }

                            if (dt.Rows.Count > 0)
                            {
                                // A found product option gets only its value column rewritten,
                                // with the constant text built from the option names.
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option SET value = '{3}' WHERE product_option_id ={0} AND product_id ={1} AND option_id={2}", product_option.product_option_id, product_option.product_id, product_option.option_id, OCEscape(product_option.option_value)));
                            }
                            else
                            {
                                // The DELETE uses only product_id and option_id ({1} and {2}). It
                                // removes this product's row for the option whatever its
                                // product_option_id, so the insert that follows cannot leave two
                                // rows for one product and option.
                                OCQuery(String.Format("DELETE FROM " + base.StringOption0 + "product_option WHERE product_id ={1} AND option_id={2}", product_option.product_option_id, product_option.product_id, product_option.option_id, product_option.option_value, product_option.required));
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option(product_option_id, product_id, option_id, value, required) VALUES({0},{1},{2},'{3}',{4})", product_option.product_option_id, product_option.product_id, product_option.option_id, OCEscape(product_option.option_value), product_option.required));
                            }
                        }

                        // Before quantities are added, the option value and product quantities of
                        // each non-ignored good are set to 0. Values missing from the current
                        // stock list end at 0 instead of keeping an old count, and the additions
                        // below start from 0.
                        foreach (DataRow dataRow in GlobalData.ExecuteDataset("SELECT ID AS product_id FROM Goods WHERE Goods.GroupID IN " + GroupFilter + usability, new object[0]).Tables[0].Rows)
                        {
                            if (!ignoreProductID.Contains(Convert.ToInt32(dataRow[0])))
                            {
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value SET quantity = 0 WHERE product_id={0}", dataRow[0].ToString()));
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = 0 WHERE product_id={0}", dataRow[0].ToString()));
                            }
                        }

                        for (int i = 0; i < catalog.product_option_values.Count; i++)
                        {
                            Application.DoEvents();
                            // Progress is posted when the index ends in 00, so at 100, 200 and so
                            // on. Index 0 reads '0' and does not match.
                            if (i.ToString("0").EndsWith("00"))
                                this.ServerMessage = String.Format("Option {0} from {1}", i, catalog.product_option_values.Count);
                            Product_Option_Value product_option_value = catalog.product_option_values[i];

                            // Without IsOnlyUpdate there is no lookup, so every value is deleted
                            // and inserted again.
                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                // On a hit, the shop's product_option_value_id is copied into the
                                // catalog item, because the UPDATE below is keyed on that ID alone
                                // while the local query selected 0 for it.
                                DataRow[] rows = product_option_valueTable.Select();
                                if (rows.Length > 0)
                                    rows =
                                        product_option_valueTable.Select(
                                            "product_option_id = '" + product_option_value.product_option_id.ToString("0") + "' AND product_id = '" +
                                            product_option_value.product_id.ToString("0") + "' AND option_id = '" +
                                            product_option_value.option_id.ToString("0") + "' AND option_value_id = '" +
                                            product_option_value.option_value_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = product_option_valueTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                    product_option_value.product_option_value_id = Convert.ToInt32(rows[0]["product_option_value_id"]);
                                } 
                                else
                                    dt.Rows.Clear();

                            }
                            if (dt.Rows.Count > 0)
                            {
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0}",
                                    product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, 
                                    product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, product_option_value.price_prefix, 
                                    product_option_value.points, product_option_value.points_prefix, product_option_value.weight, product_option_value.weight_prefix));
                            }
                            else
                            {
                                // Deletes the row of this product, option and value before
                                // inserting, so a leftover row does not stay next to the new one.
                                OCQuery(String.Format("DELETE FROM " + base.StringOption0 + "product_option_value WHERE product_option_id = {0} AND product_id = {1} AND option_id = {2} AND option_value_id = {3}", product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id));
                                // Without a lookup, product_option_value_id keeps the catalog's
                                // own value. Numeric fields are written raw, and the three
                                // prefixes are quoted through OCEscape.
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,option_id,option_value_id,quantity,subtract,price,price_prefix,points,points_prefix,weight,weight_prefix) VALUES({0},{1},{2},{3},{4},{5},{6},{7},'{8}',{9},'{10}',{11},'{12}')", product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, OCEscape(product_option_value.price_prefix), product_option_value.points, OCEscape(product_option_value.points_prefix), product_option_value.weight, OCEscape(product_option_value.weight_prefix)));
                            }


                            // The quantity is added, not set. After the reset above, a product
                            // whose values hold 3 and 2 ends at 5.
                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = quantity + {0} WHERE product_id = {1}", product_option_value.quantity, product_option_value.product_id));

                        }
                        #endregion
                    }
                    break;
                case "1.4.9.3":
                    break;
                // Any OCVersion not listed in the cases above comes here.
                default:
                    {
                        #region Latest

                        // This path repeats the steps above: preloading, paging, options, option
                        // values, product options, the reset and the quantities. It differs in
                        // four ways: option_value_description is preloaded without names, a
                        // failing name check is caught on its own, the product option update
                        // writes option_value, and the insert column depends on OCVersion.
                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                            String.Format("SELECT option_id FROM `" + base.StringOption0 + "option` WHERE option_id = " + optionID.ToString("0"))));
                        DataTable optionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_id, language_id FROM " + base.StringOption0 + "option_description WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_descriptionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_value_id, option_id FROM " + base.StringOption0 + "option_value WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_valueTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                        String.Format("SELECT option_value_id, language_id, option_id FROM " + base.StringOption0 + "option_value_description WHERE option_id = " + optionID.ToString("0"))));
                        DataTable option_value_descriptionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                            String.Format("SELECT product_option_id, product_id, option_id FROM " + base.StringOption0 + "product_option WHERE option_id = " + optionID.ToString("0"))));
                        DataTable product_optionTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        // Paging works as above, with 1000 rows per page, at most 2000 pages, and
                        // a stop at the first empty page.
                        DataTable product_option_valueTable = null;
                        try
                        {
                            Int32 limit = 1000;
                            this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Processing;

                            for (Int32 i = 0; i < 2000; i++)
                            {
                                Application.DoEvents();
                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(
                                    String.Format("SELECT product_option_value_id, product_option_id, product_id, option_id, option_value_id FROM " + base.StringOption0 + "product_option_value WHERE option_id = " + optionID.ToString("0") + " LIMIT {0}, {1}", i * limit, limit)));
                                DataTable product_option_valueTable1 = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                if (product_option_valueTable1.Rows.Count == 0)
                                    break;
                                Logger.RegisterMessage(this, "Product options values " + product_option_valueTable1.Rows.Count.ToString() + " records read!");
                                if (product_option_valueTable == null)
                                    product_option_valueTable = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                else
                                    foreach (DataRow row in product_option_valueTable1.Rows)
                                        product_option_valueTable.Rows.Add(row.ItemArray);
                            }
                            this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Running;
                            if (product_option_valueTable == null)
                                product_option_valueTable = new DataTable();
                        }
                        catch (Exception e)
                        {
                            Logger.RegisterMessage(this, e.Message);
                        }

                        // Options are inserted only when missing, with the same in-memory lookup
                        // rule as on the path above.
                        for (int i = 0; i < catalog.options.Count; i++)
                        {
                            Application.DoEvents();
                            Option option = catalog.options[i];

                            if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                dt = (new DataTable());
                            else
                            {
                                DataRow[] rows = optionTable.Select();
                                if (rows.Length > 0)
                                    rows = optionTable.Select("option_id = '" + option.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = optionTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }
                            if (dt.Rows.Count <= 0)
                            {
                                OCQuery(String.Format("INSERT INTO `" + base.StringOption0 + "option`(option_id, type, sort_order) VALUES ({0},'{1}',{2})",
                                    option.option_id, OCEscape(option.type), option.sort_order), true);
                            }
                            Option_Description option_Description = catalog.option_descriptions.Find(item => item.option_id == option.option_id);
                            if (option_Description != null)
                            {
                                for (int j = 1; j < langList.Count; j++)
                                {
                                    try
                                    {
                                        if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                            dt = (new DataTable());
                                        else
                                        {
                                            DataRow[] rows = option_descriptionTable.Select();
                                            if (rows.Length > 0)
                                                rows = option_descriptionTable.Select("option_id = '" + option_Description.option_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "'");
                                            if (rows.Length > 0)
                                            {
                                                dt = option_descriptionTable.Clone();
                                                dt.Rows.Add(rows[0].ItemArray);
                                            }
                                            else
                                                dt.Rows.Clear();
                                        }
                                        if (dt.Rows.Count > 0)
                                        {
                                            if (string.IsNullOrEmpty(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name))
                                                continue;
                                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "option_description SET name = '{2}' WHERE option_id = {0} AND language_id = {1}", option_Description.option_id, langList[j], OCEscape(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        else
                                        {
                                            OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_description(option_id, language_id, name) VALUES ({0},{1},'{2}')",
                                                option_Description.option_id, langList[j], OCEscape(option_Description.descriptions.descriptionDict[langDict[langList[j]]].name)), true);
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        Logger.RegisterMessage(this, e.Message + "\r\noption_description4");
                                    }
                                }
                            }
                        }

                        // Option values are inserted only when missing, and image and sort_order
                        // are written only on insert, as above.
                        for (int i = 0; i < catalog.option_values.Count; i++)
                        {
                            Application.DoEvents();
                            Option_Value option_value = catalog.option_values[i];

                            if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                dt = (new DataTable());
                            else
                            {
                                DataRow[] rows = option_valueTable.Select();
                                if (rows.Length > 0)
                                    rows = option_valueTable.Select("option_value_id = '" + option_value.option_value_id.ToString("0") + "' AND option_id = '" + option_value.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = option_valueTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }
                            if (dt.Rows.Count <= 0)
                            {
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_value(option_value_id, option_id, image, sort_order) VALUES({0},{1},'{2}',{3})",
                                    option_value.option_value_id, option_value.option_id, OCEscape(option_value.image), option_value.sort_order));
                            }
                            Option_Value_Description option_value_description = catalog.option_value_descriptions.Find(item => item.option_value_id == option_value.option_value_id);
                            if (option_value_description != null)
                            {
                                for (int j = 1; j < langList.Count; j++)
                                {
                                    try
                                    {
                                        if (!IsOnlyUpdate && !IsOnlyNewProducts)
                                            dt = (new DataTable());
                                        else
                                        {
                                            DataRow[] rows = option_value_descriptionTable.Select();
                                            if (rows.Length > 0)
                                                rows =
                                                    option_value_descriptionTable.Select(
                                                        "option_value_id = '" + option_value_description.option_value_id.ToString("0") + "' AND language_id = '" +
                                                        langList[j].ToString("0") + "' AND option_id = '" +
                                                        option_value_description.option_id.ToString("0") + "'");
                                            if (rows.Length > 0)
                                            {
                                                dt = option_value_descriptionTable.Clone();
                                                dt.Rows.Add(rows[0].ItemArray);
                                            }
                                            else
                                                dt.Rows.Clear();
                                        }
                                        if (dt.Rows.Count > 0)
                                        {
                                            // A failure while reading the name, such as a language
                                            // missing from langDict, is logged with the index and
                                            // skips only this language, without reaching the outer
                                            // catch.
                                            try
                                            {
                                                if (string.IsNullOrEmpty(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name))
                                                    continue;
                                            }
                                            catch (Exception)
                                            {
                                                Logger.RegisterMessage(this, "index:" + j.ToString());
                                                continue;
                                            }
                                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "option_value_description SET name = '{3}' WHERE option_value_id = {0} AND language_id = {1} AND option_id = {2}", option_value_description.option_value_id, langList[j], option_value_description.option_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        else
                                        {
                                            OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "option_value_description(option_value_id, language_id, option_id, name) VALUES({0},{1},{2},'{3}')",
                                                option_value_description.option_value_id, langList[j], option_value_description.option_id, OCEscape(option_value_description.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        Logger.RegisterMessage(this, e.Message + "\r\noption_value_description5");
                                    }
                                }
                            }
                        }

                        // Product options are looked up only with IsOnlyUpdate. A hit updates the
                        // row, and a miss deletes this product's row for the option and then
                        // inserts a new one.
                        for (int i = 0; i < catalog.product_options.Count; i++)
                        {
                            Application.DoEvents();
                            Product_Option product_option = catalog.product_options[i];

                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                DataRow[] rows = product_optionTable.Select();
                                if (rows.Length > 0)
                                    rows =
                                        product_optionTable.Select(
                                            "product_option_id = '" + product_option.product_option_id.ToString("0") + "' AND product_id = '" +
                                            product_option.product_id.ToString("0")
                                            + "' AND option_id = '" + product_option.option_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = product_optionTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                }
                                else
                                    dt.Rows.Clear();
                            }

                            if (dt.Rows.Count > 0)
                            {
                                // On this path the product option's text goes into the
                                // option_value column.
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option SET option_value = '{3}' WHERE product_option_id ={0} AND product_id ={1} AND option_id={2}", product_option.product_option_id, product_option.product_id, product_option.option_id, OCEscape(product_option.option_value)));
                            }
                            else
                            {
                                // The DELETE matches product_id and option_id only, so any earlier
                                // row for this product and option is removed before the insert.
                                OCQuery(String.Format("DELETE FROM " + base.StringOption0 + "product_option WHERE product_id ={1} AND option_id={2}", product_option.product_option_id, product_option.product_id, product_option.option_id, product_option.option_value, product_option.required));
                                // The insert writes the text into the value column for the
                                // versions listed and into option_value for any other version.
                                switch (this.OCVersion)
                                {
                                    case "3.0.2.0":
                                    case "3.0.3.2":
                                    case "3.0.3.3":
                                    case "3.0.3.6":
                                    case "3.0.3.7":
                                    case "3.0.3.8":
                                    case "4.0.2.3":
                                        OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option(product_option_id, product_id, option_id, value, required) VALUES({0},{1},{2},'{3}',{4})", product_option.product_option_id, product_option.product_id, product_option.option_id, OCEscape(product_option.option_value), product_option.required));
                                        break;
                                    default:
                                        OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option(product_option_id, product_id, option_id, option_value, required) VALUES({0},{1},{2},'{3}',{4})", product_option.product_option_id, product_option.product_id, product_option.option_id, OCEscape(product_option.option_value), product_option.required));
                                        break;
                                }
                            }
                        }

                        // Same reset as above: option value and product quantities of non-ignored
                        // goods are set to 0 before the additions below.
                        foreach (DataRow dataRow in GlobalData.ExecuteDataset("SELECT ID AS product_id FROM Goods WHERE Goods.GroupID IN " + GroupFilter + usability, new object[0]).Tables[0].Rows)
                        {
                            if (!ignoreProductID.Contains(Convert.ToInt32(dataRow[0])))
                            {
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value SET quantity = 0 WHERE product_id={0}", dataRow[0].ToString()));
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = 0 WHERE product_id={0}", dataRow[0].ToString()));
                            }
                        }

                        for (int i = 0; i < catalog.product_option_values.Count; i++)
                        {
                            Application.DoEvents();
                            if (i.ToString("0").EndsWith("00"))
                                this.ServerMessage = String.Format("Option {0} from {1}", i, catalog.product_option_values.Count);

                            Product_Option_Value product_option_value = catalog.product_option_values[i];

                            // Without IsOnlyUpdate there is no lookup, so every value is deleted
                            // and inserted again.
                            if (!IsOnlyUpdate)
                                dt = (new DataTable());
                            else
                            {
                                // The lookup matches product option, product, option and value
                                // IDs. A hit supplies the shop's product_option_value_id that the
                                // UPDATE is keyed on.
                                DataRow[] rows = product_option_valueTable.Select();
                                if (rows.Length > 0)
                                    rows =
                                        product_option_valueTable.Select(
                                            "product_option_id = '" + product_option_value.product_option_id.ToString("0") + "' AND product_id = '" +
                                            product_option_value.product_id.ToString("0") + "' AND option_id = '" +
                                            product_option_value.option_id.ToString("0") + "' AND option_value_id = '" +
                                            product_option_value.option_value_id.ToString("0") + "'");
                                if (rows.Length > 0)
                                {
                                    dt = product_option_valueTable.Clone();
                                    dt.Rows.Add(rows[0].ItemArray);
                                    product_option_value.product_option_value_id = Convert.ToInt32(rows[0]["product_option_value_id"]);
                                }
                                else
                                    dt.Rows.Clear();
                            }
                            // A hit gets only its quantity set. A miss deletes the matching row,
                            // then inserts all fields.
                            if (dt.Rows.Count > 0)
                            {
                                OCQuery(String.Format("UPDATE " + base.StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0}",
                                    product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id,
                                    product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, product_option_value.price_prefix,
                                    product_option_value.points, product_option_value.points_prefix, product_option_value.weight, product_option_value.weight_prefix));
                            }
                            else
                            {
                                // Deletes the row of this product, option and value before
                                // inserting, so a leftover row does not stay next to the new one.
                                OCQuery(String.Format("DELETE FROM " + base.StringOption0 + "product_option_value WHERE product_option_id = {0} AND product_id = {1} AND option_id = {2} AND option_value_id = {3}", product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id));
                                OCQuery(String.Format("INSERT INTO " + base.StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,option_id,option_value_id,quantity,subtract,price,price_prefix,points,points_prefix,weight,weight_prefix) VALUES({0},{1},{2},{3},{4},{5},{6},{7},'{8}',{9},'{10}',{11},'{12}')", product_option_value.product_option_value_id, product_option_value.product_option_id, product_option_value.product_id, product_option_value.option_id, product_option_value.option_value_id, product_option_value.quantity, product_option_value.subtract, product_option_value.price, OCEscape(product_option_value.price_prefix), product_option_value.points, OCEscape(product_option_value.points_prefix), product_option_value.weight, OCEscape(product_option_value.weight_prefix)));
                            }
                            // Adds this value's quantity to its product. Because of the reset
                            // above, each product ends with the sum over its option values.
                            OCQuery(String.Format("UPDATE " + base.StringOption0 + "product SET quantity = quantity + {0} WHERE product_id = {1}", product_option_value.quantity, product_option_value.product_id));

                        }
                        #endregion
                    }
                    break;
            }
        }

    }


}
