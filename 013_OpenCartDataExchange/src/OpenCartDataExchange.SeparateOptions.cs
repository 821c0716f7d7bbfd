/*
 * Exports up to three warehouse stock attributes, lot, serial number and location, to an OpenCart
 * shop as select options, in one pass per configured option name. Each pass finds the shop's ID
 * for the option or falls back to a computed one, then reads that attribute's values and per-good
 * stock from the warehouse Store, Lots and Goods tables into the shared catalog. It merges stock
 * rows of the same good and value and writes options, values, descriptions, product options and
 * quantities through the shop bridge. The write path depends on OCVersion. The update-only and
 * new-products-only modes look up shop rows before writing, while a full run clears shop option
 * tables first for most versions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml.Serialization;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers;
using System.Windows.Forms;

using System.Web.Services;
using System.Web;
using static TelbebexUtilityCenter.DeviceServer;
using System.Net.Sockets;

namespace OpenCartDataExchange
{
    public partial class OpenCartDataExchange : DeviceServer
    {
        /// <summary>
        /// Option1, Option2 and Option3 name the shop options for slots 0, 1 and 2. A slot's index
        /// fixes its warehouse column: 0 reads Lot, 1 reads SerialNo, 2 reads Location. Setting
        /// only Option2 therefore exports serial numbers alone. Every pass works on the shared
        /// catalog and on the members ocAnswer, optionID and dt, which each pass and each step
        /// overwrite. Nothing is reset between passes, so later passes see what earlier ones
        /// gathered.
        /// </summary>
        private void SelectOptionsSeparate()
        {
            #region SelectOptionsSeparate
            string sql1 = "";
            string countField = "";
            DataSet ds;

            // One entry per slot; an entry stays empty when its option name isn't set, and that
            // slot's pass is skipped.
            string[] arrChecked = new string[3] { "", "", "" };
            string[] arrLocalize = new string[3] { "", "", "" };

            // The document type list holds names as LocaleString returns them. Without the Options
            // entry the method returns before any warehouse read or shop write, deletes included.
            if (!DocumentTypesList.Contains(LocaleString("Options"))) { return; }

            if (!String.IsNullOrEmpty(Option1)) { arrChecked[0] = Option1; }
            if (!String.IsNullOrEmpty(Option2)) { arrChecked[1] = Option2; }
            if (!String.IsNullOrEmpty(Option3)) { arrChecked[2] = Option3; }

            for (int i = 0; i < arrChecked.Length; i++)
            {
                sql1 = ""; countField = "";
                countField = arrChecked[i];
                // A slot with no option name skips its whole pass: no lookup, no catalog entries,
                // no shop deletes or writes.
                if (!String.IsNullOrEmpty(countField))
                {
                    DataTable dtOptionID = new DataTable();

                    try
                    {
                        // Asks the shop for the ID of an option with this name, with quotes in the
                        // name doubled so the literal stays intact. The bridge answers JSON whose
                        // result field is parsed into a DataTable.
                        ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_id FROM " + StringOption0 + "option_description WHERE name = '" + countField.Replace("'", "''") + "'")));
                        dtOptionID = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                        // With no shop option of that name, or on any error in the request or
                        // parse, the pass uses 111 + i * 1000. That gives 111 for slot 0, 1111 for
                        // slot 1 and 2111 for slot 2, so the fallback IDs of different slots
                        // differ.
                        if (dtOptionID.Rows.Count > 0) optionID = Convert.ToInt32(dtOptionID.Rows[0][0]); else optionID = 111 + i * 1000;
                    }
                    catch (Exception e1) { Logger.RegisterMessage(this, "optionID = " + (111 + i * 1000) + ": " + e1.Message); optionID = 111 + i * 1000; }

                    if (!String.IsNullOrEmpty(countField))
                    {
                        // TOP 1 over Goods turns the constant option ID, type and name into a
                        // single warehouse row. That row feeds both the Option and the
                        // Option_Description constructors. If no good with a positive ID exists,
                        // the query returns no row and the option isn't added to the catalog.
                        sql1 = AddQuery(sql1, " SELECT TOP 1 " + (optionID).ToString("0") + @" AS option_id, 'select' AS type, '" + countField.Replace("'", "''") + @"' AS name FROM Goods WHERE goods.ID > 0");
                        ds = GlobalData.ExecuteDataset(sql1);

                        foreach (DataRow dr in ds.Tables[0].Rows)
                        {
                            // Appends to the catalog without clearing it, so after all passes
                            // catalog.options holds one entry for each slot whose query returned a
                            // row.
                            catalog.options.Add(new Option(dr));
                            catalog.option_descriptions.Add(new Option_Description(dr));
                        }
                    }

                    // The three switches below map the same slot index to the same column. The
                    // value queries use the bare column name; the product option query uses it
                    // quoted as a literal.
                    sql1 = ""; countField = "";

                    switch (i)
                    {
                        case 0:
                            countField = "Lot";
                            break;
                        case 1:
                            countField = "SerialNo";
                            break;
                        case 2:
                            countField = "Location";
                            break;

                        default: break;
                    }
                    if (!String.IsNullOrEmpty(countField))
                    {
                        // Lists the distinct values of the slot's column among lots in stock (Qtty
                        // > 0) of goods in the group filter. StoreID is i * 10000000 + Store.ID:
                        // slot 1 with store row 42 gives 10000042. Option_Value takes that as its
                        // provisional option_value_id, which keeps IDs of different slots apart.
                        // Because StoreID is selected, each stock row yields its own row, even
                        // when names repeat.
                        sql1 = AddQuery(sql1, @" SELECT DISTINCT " + (optionID).ToString("0") + @" AS option_id, " + countField + @" AS name, LotOrder, GoodID, ObjectID, LotID, " + i + @"*10000000 + Store.ID as StoreID FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + usability);
                        ds = GlobalData.ExecuteDataset(sql1);
                        DataTable dtOptionValues = new DataTable();

                        try
                        {
                            // Reads the values the shop already has for this option, so a
                            // warehouse value whose name matches can keep the shop's IDs. On
                            // failure dtOptionValues stays empty, and every value keeps its
                            // StoreID-based ID and the pass's optionID.
                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_value_id, language_id, option_id, name FROM " + StringOption0 + "option_value_description WHERE option_id = " + (optionID).ToString("0"))));
                            dtOptionValues = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                        }
                        catch (Exception e2)
                        {
                            Logger.RegisterMessage(this, e2.Message);
                        }

                        foreach (DataRow dr in ds.Tables[0].Rows)
                        {
                            try
                            {
                                // DoEvents lets the WinForms message loop run during this long
                                // export so the host window keeps responding. Other UI events may
                                // run before the loop goes on.
                                Application.DoEvents();
                                Option_Value ov = new Option_Value(dr);

                                // Matches the shop values by exact name through DataTable.Select,
                                // with quotes doubled inside the filter literal. A null name is
                                // searched as an empty one.
                                DataRow[] datarow = dtOptionValues.Rows.Count > 0 ? dtOptionValues.Select("name = '" + (ov.name ?? "").Replace("'", "''") + "'") : new DataRow[0];

                                if (datarow.Length != 0)
                                {
                                    // A shop match replaces both the value ID and the option ID,
                                    // so the writes below address the shop's existing value rather
                                    // than a new one.
                                    ov.option_value_id = Convert.ToInt32(datarow[0]["option_value_id"]);
                                    ov.option_id = Convert.ToInt32(datarow[0]["option_id"]);
                                }

                                // Skips a value when the catalog already has one with the same
                                // name or the same ID, values of earlier passes included. A lot
                                // number equal to an earlier serial number is therefore kept once,
                                // under the first option that listed it. Since every stock row
                                // came back separately, a name met again on a later store row is
                                // dropped here and the first row's ID stays.
                                if (catalog.option_values.FindAll(item => item.name == ov.name).Count > 0 || catalog.option_values.FindAll(item => item.option_value_id == ov.option_value_id).Count > 0) continue;

                                // sqlExt records which warehouse column the value came from.
                                ov.sqlExt = countField;
                                catalog.option_values.Add(ov);

                                // The description takes the value's final ID, including one taken
                                // over from the shop. This keeps the value and its description
                                // linked for the description writes, which look descriptions up by
                                // option_value_id.
                                Option_Value_Description ovd = new Option_Value_Description(dr);
                                ovd.option_value_id = ov.option_value_id;
                                catalog.option_value_descriptions.Add(ovd);
                            }
                            catch (Exception e3)
                            {
                                // On failure the whole warehouse row is logged with its fields
                                // joined by semicolons, and the loop goes on with the next row.
                                string[] items = new string[dr.ItemArray.Length];
                                for (int f = 0; f < dr.ItemArray.Length; f++) items[f] = dr.ItemArray[f].ToString();
                                Logger.RegisterMessage(this, e3.Message + string.Join(";", items));
                            }
                        }
                        // Sorts every value gathered so far by name, using culture-aware string
                        // comparison, and numbers them from 1. Earlier passes' values are
                        // renumbered too. For example, values gathered as 'B' then 'A' end as 'A'
                        // = 1 and 'B' = 2.
                        catalog.option_values.Sort((item, item1) => item.name.CompareTo(item1.name));
                        for (int f2 = 0; f2 < catalog.option_values.Count; f2++)
                            catalog.option_values[f2].sort_order = f2 + 1;
                    }

                    sql1 = ""; countField = "";
                    switch (i)
                    {
                        case 0:
                            // Quoted here, so every product option stores the literal text Lot,
                            // SerialNo or Location as its value, not a stock value.
                            countField = "'Lot'";
                            break;
                        case 1:
                            countField = "'SerialNo'";
                            break;
                        case 2:
                            countField = "'Location'";
                            break;

                        default: break;
                    }
                    if (!String.IsNullOrEmpty(countField))
                    {
                        // Builds one product option per good in the group filter with ID i *
                        // 1000000 + good ID. Good 17 gets 17 in slot 0 and 2000017 in slot 2.
                        // product_id is the good ID, and goods in ignoreProductID are left out;
                        // the check reads column 1, which is product_id.
                        sql1 = AddQuery(sql1, @" SELECT DISTINCT ( " + i +
                            @"*1000000 + Id) AS product_option_id, Id AS product_id, " + (optionID).ToString("0") + @" AS option_id, " + countField + @" AS option_value FROM Goods WHERE Goods.GroupID in " + GroupFilter + usability);
                        ds = GlobalData.ExecuteDataset(sql1);

                        foreach (DataRow dr in ds.Tables[0].Rows)
                        { if (!ignoreProductID.Contains(Convert.ToInt32(dr[1]))) catalog.product_options.Add(new Product_Option(dr)); }
                    }

                    sql1 = ""; countField = "";
                    // Grouping by the store row keeps one row per Store entry. The same good and
                    // value can therefore arrive in several rows, and they are summed further
                    // down.
                    string groupBy = " GROUP BY GoodID, LotOrder, LotID, ObjectID, Store.ID";

                    switch (i)
                    {
                        case 0:
                            countField = "Lot";
                            groupBy += ",Lot";
                            break;
                        case 1:
                            countField = "SerialNo";
                            groupBy += ",SerialNo";
                            break;
                        case 2:
                            countField = "Location";
                            groupBy += ",Location";
                            break;

                        default: break;
                    }
                    if (!String.IsNullOrEmpty(countField))
                    {
                        // Per-stock-row quantities of each value. product_option_id uses the same
                        // i * 1000000 + GoodId formula as the product options, which ties each
                        // value row to its product's option. The selected option_value_id of 0 is
                        // replaced in the constructor, and product_option_value_id stays 0 unless
                        // update-only mode later finds the shop's row.
                        sql1 = AddQuery(sql1, @" SELECT DISTINCT 0 AS product_option_value_id, " + i + @"*1000000 + GoodId AS product_option_id, GoodId AS product_id, " + (optionID).ToString("0") + @" AS option_id, " + countField + @" AS option_value, 0 AS option_value_id, SUM(Qtty) as quantity, 0 AS price, LotOrder, GoodID, ObjectID, LotID, " + i + @"*10000000 +Store.ID as StoreID FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 AND Store.GoodID = Goods.Id AND Goods.GroupID in " + GroupFilter + usability + groupBy);

                        ds = GlobalData.ExecuteDataset(sql1);
                        // Column 2 is product_id. The Product_Option_Value constructor looks its
                        // name up in catalog.option_values, so the values must be gathered earlier
                        // in the pass. A name with no catalog value leaves option_value_id at 0.
                        foreach (DataRow dr in ds.Tables[0].Rows)
                        { if (!ignoreProductID.Contains(Convert.ToInt32(dr[2]))) catalog.product_option_values.Add(new Product_Option_Value(dr)); }

                        // Collects one row per good and value, carrying the group's total
                        // quantity.
                        List<Product_Option_Value> ovList = new List<Product_Option_Value>();

                        // opt-- then opt++ leaves opt at 0 for every iteration. Each iteration
                        // takes the first remaining row and sums its whole group, which includes
                        // the row itself. RemoveAll then drops the group, so the list shrinks
                        // until the loop condition fails. Example: good 5 with value 'A' in three
                        // rows of 2, 3 and 1 leaves one row, the first of the three, with quantity
                        // 6.
                        for (int opt = 0; opt < catalog.product_option_values.Count; opt--, opt++)
                        {
                            var ov = catalog.product_option_values[opt];

                            var list = catalog.product_option_values.FindAll(item => item.product_id_ex == ov.product_id_ex && item.option_value == ov.option_value);

                            double ovqty = 0;

                            if (list.Count > 0) list.ForEach(item => { ovqty += item.quantity; });
                            catalog.product_option_values.RemoveAll(item => item.product_id_ex == ov.product_id_ex && item.option_value == ov.option_value);

                            ov.quantity = ovqty;

                            ovList.Add(ov);
                        }

                        // The merged rows replace the whole list. Rows kept from earlier passes
                        // are in it as well and go through the merge again.
                        catalog.product_option_values.Clear();
                        catalog.product_option_values.AddRange(ovList);
                    }

                    if (!IsOnlyUpdate && !IsOnlyNewProducts)
                    {

                        switch (OCVersion)
                        {
                            case "1.4.9.3":
                                break;
                            case "1.4.9.1":
                                OCQuery("DELETE FROM " + StringOption0 + "product_option");
                                OCQuery("DELETE FROM " + StringOption0 + "product_option_value");
                                OCQuery("DELETE FROM " + StringOption0 + "product_option_value_description");
                                break;
                            default:
                                // option is quoted with backticks because OPTION is a reserved
                                // word in MySQL; the other table names need no quoting.
                                OCQuery("DELETE FROM `" + StringOption0 + "option`");
                                OCQuery("DELETE FROM " + StringOption0 + "option_description");
                                OCQuery("DELETE FROM " + StringOption0 + "option_value");
                                OCQuery("DELETE FROM " + StringOption0 + "option_value_description");
                                OCQuery("DELETE FROM " + StringOption0 + "product_option");
                                OCQuery("DELETE FROM " + StringOption0 + "product_option_value");
                                break;
                        }
                    }

                    // Called after this pass's deletes and before any of its shop reads or writes
                    // below.
                    SendQuery();

                    switch (OCVersion)
                    {
                        case "1.4.9.3":
                            break;
                        case "1.4.9.1":
                            for (int iov = 0; iov < catalog.option_values.Count; iov++)
                            {
                                Application.DoEvents();
                                Option_Value ov = catalog.option_values[iov];

                                if (IsOnlyUpdate || IsOnlyNewProducts)
                                {
                                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_value_id FROM " + StringOption0 + "product_option_value WHERE product_option_value_id = {0} AND product_option_id = {1}", ov.option_value_id, ov.option_id)));
                                    dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option_value(product_option_value_id, product_option_id, image, sort_order) VALUES({0},{1},'{2}',{3})", ov.option_value_id, ov.option_id, ov.image, ov.sort_order));
                            }

                            // Product options are looked up only in update-only mode; in the other
                            // modes each one is inserted with just its ID and product.
                            for (int iov = 0; iov < catalog.product_options.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Product_Option po = catalog.product_options[iov];

                                if (IsOnlyUpdate)
                                {
                                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_id FROM " + StringOption0 + "product_option WHERE product_option_id ={0} AND product_id ={1}", po.product_option_id, po.product_id, po.option_id, po.option_value)));
                                    dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option(product_option_id, product_id) VALUES({0},{1})", po.product_option_id, po.product_id, po.option_id, po.option_value, po.required));
                                #endregion
                            }

                            // Runs just before the value loop, whose product UPDATE adds each
                            // value's quantity to the product's current quantity rather than
                            // setting it.
                            ResetProductQuantities();

                            for (int iov = 0; iov < catalog.product_option_values.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();
                                // Shows progress on every tenth value: iov 0, 10, 20 and so on end
                                // in 0.
                                if (iov.ToString("0").EndsWith("0")) ServerMessage = string.Format("Option {0} from {1}", iov, catalog.product_option_values.Count);
                                Product_Option_Value ov = catalog.product_option_values[iov];

                                // In update-only mode the row is looked up by its IDs.
                                // product_option_value_id is still the 0 from the warehouse query
                                // at this point.
                                if (IsOnlyUpdate)
                                {
                                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_value_id FROM " + StringOption0 + "product_option_value WHERE product_option_value_id = {0} AND product_option_id = {1} AND product_id={2}", ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id)));
                                    dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count > 0)
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0} AND product_option_id = {1} AND product_id={2}",
                                        ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));
                                else
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,quantity,subtract,price,price_prefix) VALUES({0},                {1},            {2},           {5},    {6},    {7},    '{8}')"
                                        , ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));

                                // Adds this value's quantity to its product, so a product with
                                // values of 4 and 6 gains 10 in total.
                                OCQuery(String.Format("UPDATE " + StringOption0 + "product SET quantity = quantity + {0} WHERE product_id = {1}", ov.quantity, ov.product_id));

                                // The description is found through the option_value_id copied from
                                // the catalog value of the same name. A value with no catalog
                                // match, and so ID 0, finds none and gets no description.
                                Option_Value_Description ovd = catalog.option_value_descriptions.Find(item => item.option_value_id == ov.option_value_id);
                                if (ovd != null)
                                {
                                    // Languages start at index 1, so langList[0] is never written.
                                    // langDict maps the language ID to the code under which
                                    // Descriptions stored the text, and every code holds the same
                                    // name.
                                    for (int j = 1; j < langList.Count; j++)
                                    {
                                        try
                                        {
                                            if (IsOnlyUpdate || IsOnlyNewProducts)
                                            {
                                                ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_value_id FROM " + StringOption0 + "product_option_value_description WHERE product_option_value_id = {0} AND language_id = {1} AND product_id = {2}", ovd.option_value_id, langList[j], ov.product_id)));
                                                dt = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                            }
                                            else dt = new DataTable();

                                            // An existing description is renamed only when the new
                                            // name isn't blank after trimming, while a missing one
                                            // is inserted even when blank. An error in one
                                            // language is logged with the marker
                                            // option_value_description1, and the next language is
                                            // tried.
                                            if (dt.Rows.Count > 0)
                                            {
                                                if (string.IsNullOrEmpty(ovd.descriptions.descriptionDict[langDict[langList[j]]].name.Trim())) continue;

                                                OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value_description SET name = '{3}' WHERE product_option_value_id = {0} AND language_id = {1} AND product_id = {2}", ovd.option_value_id, langList[j], ov.product_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                            }
                                            else
                                                OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option_value_description(product_option_value_id, language_id, product_id, name) VALUES({0},{1},{2},'{3}')", ovd.option_value_id, langList[j], ov.product_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        catch (Exception e) { Logger.RegisterMessage(this, e.Message + "\r\noption_value_description1"); }
                                    }
                                }
                                #endregion
                            }
                            break;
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
                        case "3.0.3.6":
                        case "3.0.3.7":
                        case "3.0.3.8":
                        case "3.0.3.3":
                        case "4.0.2.3":
                            // These versions load the shop's option, option description, option
                            // value, value description and product option tables whole, with no
                            // filter by option. Existence is then tested in memory instead of by a
                            // query per row.
                            DataTable dtO;
                            DataTable dtOD;
                            DataTable dtOV;
                            DataTable dtOVD;
                            DataTable dtPO;
                            DataTable dtPOV;

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_id FROM `" + StringOption0 + "option`")));
                            dtO = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_id, language_id FROM " + StringOption0 + "option_description ")));
                            dtOD = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_value_id, option_id FROM " + StringOption0 + "option_value ")));
                            dtOV = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_value_id, language_id, option_id, name FROM " + StringOption0 + "option_value_description ")));
                            dtOVD = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_id, product_id, option_id FROM " + StringOption0 + "product_option ")));
                            dtPO = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            dtPOV = null;

                            try
                            {
                                // Reads this option's product_option_value rows in pages of 1000
                                // through LIMIT offset, count: page 0 covers rows 0 to 999 and
                                // page 1 rows 1000 to 1999. Reading stops at the first empty page
                                // or after 2000 pages, which is 2,000,000 rows.
                                int step = 1000;

                                // ServerActiveState reads Read while paging and is set back to
                                // Ready after the loop and in the catch alike.
                                ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Read;
                                for (int count = 0; count < 2000; count++)
                                {
                                    Application.DoEvents();

                                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_value_id, product_option_id, product_id, option_id, option_value_id FROM " + StringOption0 + @"product_option_value WHERE option_id = " + optionID.ToString("0") + @" LIMIT {0}, {1}", count * step, step)));
                                    DataTable dtTemp = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                                    if (dtTemp.Rows.Count == 0) break;

                                    Logger.RegisterMessage(this, "Product options values " + dtTemp.Rows.Count.ToString() + " records read!");

                                    // The first page is parsed again to become dtPOV with the
                                    // JSON's columns. Later pages are appended by value through
                                    // ItemArray, which relies on their columns coming in the same
                                    // order.
                                    if (dtPOV == null)
                                        dtPOV = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());
                                    else
                                        foreach (DataRow dr in dtTemp.Rows) dtPOV.Rows.Add(dr.ItemArray);
                                }
                                ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Ready;
                                // With no rows read, or with an error before the first page, dtPOV
                                // becomes an empty table so the Select calls below have a table to
                                // work on.
                                if (dtPOV == null) dtPOV = new DataTable();
                            }
                            catch (Exception e) { Logger.RegisterMessage(this, e.Message); ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Ready; if (dtPOV == null) dtPOV = new DataTable(); }

                            for (int iov = 0; iov < catalog.options.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Option po = catalog.options[iov];

                                if (IsOnlyUpdate || IsOnlyNewProducts)
                                {
                                    // The existence test used by the loops below. An empty shop
                                    // table gives no rows; otherwise the rows with the wanted IDs
                                    // are selected, compared as quoted text. A hit copies the
                                    // first row into a clone of the table's schema held in dt, and
                                    // a miss clears dt's rows. In a full run dt is a new empty
                                    // table. Either way, dt.Rows.Count > 0 means the shop already
                                    // has the row.
                                    DataRow[] dr = dtO.Select();
                                    if (dr.Length != 0)
                                        dr = dtO.Select("option_id = '" + po.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtO.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                // Options are only inserted, never updated. OCQuery receives true
                                // as its second argument for this insert and for the option
                                // description insert.
                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO `" + StringOption0 + "option`(option_id, type, sort_order) VALUES ({0},'{1}',{2})", po.option_id, po.type, po.sort_order), true);

                                Option_Description pod = catalog.option_descriptions.Find(item => item.option_id == po.option_id);
                                if (pod != null)
                                {
                                    // Per language from index 1. An existing description is
                                    // renamed unless the new name is empty, and a missing one is
                                    // inserted. Failures are logged per language with the marker
                                    // option_description2.
                                    for (int j = 1; j < langList.Count; j++)
                                    {
                                        try
                                        {
                                            if (IsOnlyUpdate || IsOnlyNewProducts)
                                            {
                                                DataRow[] dr = dtOD.Select();
                                                if (dr.Length != 0)
                                                    dr = dtOD.Select("option_id = '" + pod.option_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "'");
                                                if (dr.Length != 0)
                                                {
                                                    dt = dtOD.Clone();
                                                    dt.Rows.Add(dr[0].ItemArray);
                                                }
                                                else dt.Rows.Clear();
                                            }
                                            else dt = new DataTable();

                                            // In a full run dt is empty here, so every language's
                                            // description is inserted.
                                            if (dt.Rows.Count > 0)
                                            {
                                                if (string.IsNullOrEmpty(pod.descriptions.descriptionDict[langDict[langList[j]]].name)) continue;

                                                OCQuery(String.Format("UPDATE " + StringOption0 + "option_description SET name = '{2}' WHERE option_id = {0} AND language_id = {1}", pod.option_id, langList[j], EscapeOptionText(pod.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                            }
                                            else
                                                OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_description(option_id, language_id, name) VALUES ({0},{1},'{2}')", pod.option_id, langList[j], EscapeOptionText(pod.descriptions.descriptionDict[langDict[langList[j]]].name)), true);
                                        }
                                        catch (Exception e) { Logger.RegisterMessage(this, e.Message + "\r\noption_description2"); }
                                    }
                                }
                                #endregion
                            }
                            for (int iov = 0; iov < catalog.option_values.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Option_Value ov = catalog.option_values[iov];

                                // Option values are matched on both option_value_id and option_id,
                                // which are the shop's own IDs whenever the name was found there.
                                if (IsOnlyUpdate || IsOnlyNewProducts)
                                {
                                    DataRow[] dr = dtOV.Select();
                                    if (dr.Length != 0)
                                        dr = dtOV.Select("option_value_id = '" + ov.option_value_id.ToString("0") + "' AND option_id = '" + ov.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtOV.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_value(option_value_id, option_id, image, sort_order) VALUES({0},{1},'{2}',{3})", ov.option_value_id, ov.option_id, ov.image, ov.sort_order));

                                Option_Value_Description ovd = catalog.option_value_descriptions.Find(item => item.option_value_id == ov.option_value_id);
                                if (ovd != null)
                                {
                                    for (int j = 1; j < langList.Count; j++)
                                    {
                                        try
                                        {
                                            if (IsOnlyUpdate || IsOnlyNewProducts)
                                            {
                                                DataRow[] dr = dtOVD.Select();
                                                if (dr.Length != 0)
                                                    dr = dtOVD.Select("option_value_id = '" + ovd.option_value_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "' AND option_id = '" + ovd.option_id.ToString("0") + "'");
                                                if (dr.Length != 0)
                                                {
                                                    dt = dtOVD.Clone();
                                                    dt.Rows.Add(dr[0].ItemArray);
                                                }
                                                else dt.Rows.Clear();
                                            }
                                            else dt = new DataTable();

                                            // Same rule as for option descriptions, but matched
                                            // also on option_id. Errors carry the marker
                                            // option_value_description3.
                                            if (dt.Rows.Count > 0)
                                            {
                                                if (string.IsNullOrEmpty(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)) continue;

                                                OCQuery(String.Format("UPDATE " + StringOption0 + "option_value_description SET name = '{3}' WHERE option_value_id = {0} AND language_id = {1} AND option_id = {2}", ovd.option_value_id, langList[j], ovd.option_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                            }
                                            else
                                                OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_value_description(option_value_id, language_id, option_id, name) VALUES({0},{1},{2},'{3}')", ovd.option_value_id, langList[j], ovd.option_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        catch (Exception e) { Logger.RegisterMessage(this, e.Message + "\r\noption_value_description3"); }
                                    }
                                }
                                #endregion
                            }
                            for (int iov = 0; iov < catalog.product_options.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Product_Option po = catalog.product_options[iov];

                                // Product options are looked up only in update-only mode. In the
                                // other modes, and on a miss, the product's rows for this option
                                // are deleted and one new row is inserted, so each product ends
                                // with a single row per option.
                                if (IsOnlyUpdate)
                                {
                                    DataRow[] dr = dtPO.Select();
                                    if (dr.Length != 0)
                                        dr = dtPO.Select("product_option_id = '" + po.product_option_id.ToString("0") + "' AND product_id = '" + po.product_id.ToString("0") + "' AND option_id = '" + po.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtPO.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                // This path writes the literal Lot, SerialNo or Location text into
                                // the column named value.
                                if (dt.Rows.Count > 0)
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option SET value = '{3}' WHERE product_option_id ={0} AND product_id ={1} AND option_id={2}", po.product_option_id, po.product_id, po.option_id, po.option_value));
                                else
                                {
                                    OCQuery(String.Format("DELETE FROM " + StringOption0 + "product_option WHERE product_id ={1} AND option_id={2}", po.product_option_id, po.product_id, po.option_id, po.option_value, po.required));
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option(product_option_id, product_id, option_id, value, required) VALUES({0},{1},{2},'{3}',{4})", po.product_option_id, po.product_id, po.option_id, po.option_value, po.required));
                                }
                                #endregion
                            }
                            //update product options values

                            foreach (DataRow dr in GlobalData.ExecuteDataset("SELECT ID AS product_id FROM Goods WHERE Goods.GroupID IN " + GroupFilter + usability).Tables[0].Rows)
                            {
                                // Before quantities are written, every good of the group filter
                                // outside ignoreProductID is set to zero in all its option values
                                // and in the product itself. A good whose stock has no Store rows
                                // left therefore shows zero in the shop.
                                if (!ignoreProductID.Contains(Convert.ToInt32(dr[0])))
                                {
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value SET quantity = 0 WHERE product_id={0}", dr[0].ToString()));
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product SET quantity = 0 WHERE product_id={0}", dr[0].ToString()));
                                }
                            }

                            for (int iov = 0; iov < catalog.product_option_values.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();
                                // Shows progress on every hundredth value: iov 100, 200 and so on
                                // end in 00, while 0 doesn't.
                                if (iov.ToString("0").EndsWith("00")) ServerMessage = string.Format("Option {0} from {1}", iov, catalog.product_option_values.Count);
                                Product_Option_Value ov = catalog.product_option_values[iov];

                                // Only update-only mode matches the shop's row, on product option,
                                // product, option and value IDs. It then takes the shop's
                                // product_option_value_id so the UPDATE hits that row by ID.
                                if (IsOnlyUpdate)
                                {
                                    DataRow[] dr = dtPOV.Select();
                                    if (dr.Length != 0)
                                        dr = dtPOV.Select("product_option_id = '" + ov.product_option_id.ToString("0") + "' AND product_id = '" + ov.product_id.ToString("0") + "' AND option_id = '" + ov.option_id.ToString("0") + "' AND option_value_id = '" + ov.option_value_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtPOV.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                        ov.product_option_value_id = Convert.ToInt32(dr[0]["product_option_value_id"]);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                // An existing row gets only its quantity changed; price, prefixes,
                                // points and weight keep the shop's values.
                                if (dt.Rows.Count > 0)
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0}",
                                        ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));
                                else
                                {
                                    // Otherwise the row with this ID is deleted and the full row
                                    // inserted with the catalog's defaults: subtract 1, price 0
                                    // and '+' prefixes. Outside update-only mode the ID is the
                                    // warehouse query's 0.
                                    OCQuery(String.Format("DELETE FROM " + StringOption0 + "product_option_value WHERE product_option_value_id = {0}", ov.product_option_value_id));
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,option_id,option_value_id,quantity,subtract,price,price_prefix,points,points_prefix,weight,weight_prefix) VALUES({0},{1},{2},{3},{4},{5},{6},{7},'{8}',{9},'{10}',{11},'{12}')"
                                        , ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));
                                }

                                try
                                {
                                    // Sets the product's quantity to the catalog product's total
                                    // for the same good. A good with no catalog product gives null
                                    // here, and the empty catch skips the update.
                                    Product p = catalog.products.Find(item => item.product_id_ex == ov.product_id_ex);
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product SET quantity = {0} WHERE product_id = {1}", p.quantity, p.product_id));
                                }
                                catch { }
                                #endregion
                            }
                            break;
                        default:
                            // Any other version loads the same shop tables, but only rows of this
                            // pass's option. It names the product option's value column
                            // option_value.
                            DataTable dtOption;
                            DataTable dtOption_Description;
                            DataTable dtOption_Value;
                            DataTable dtOption_Value_Description;
                            DataTable dtProduct_Option;
                            DataTable dtProduct_Option_Value;

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_id FROM `" + StringOption0 + "option` WHERE option_id = " + optionID.ToString("0"))));
                            dtOption = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_id, language_id FROM " + StringOption0 + "option_description WHERE option_id = " + optionID.ToString("0"))));
                            dtOption_Description = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_value_id, option_id FROM " + StringOption0 + "option_value WHERE option_id = " + optionID.ToString("0"))));
                            dtOption_Value = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT option_value_id, language_id, option_id FROM " + StringOption0 + "option_value_description WHERE option_id = " + optionID.ToString("0"))));
                            dtOption_Value_Description = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_id, product_id, option_id FROM " + StringOption0 + "product_option WHERE option_id = " + optionID.ToString("0"))));
                            dtProduct_Option = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                            dtProduct_Option_Value = null;

                            try
                            {
                                int step = 1000;

                                ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Read;

                                // Same paging as in the 2.x path: pages of 1000, at most 2000 of
                                // them, stopping at the first empty page.
                                for (int count = 0; count < 2000; count++)
                                {
                                    Application.DoEvents();

                                    ocAnswer = JsonConvert.DeserializeObject<OCAnswer>(OCSelect(String.Format("SELECT product_option_value_id, product_option_id, product_id, option_id, option_value_id FROM " + StringOption0 + @"product_option_value WHERE option_id = " + optionID.ToString("0") + @" LIMIT {0}, {1}", count * step, step)));
                                    DataTable dtTemp = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString());

                                    if (dtTemp.Rows.Count == 0) { break; }

                                    Logger.RegisterMessage(this, "Product options values " + dtTemp.Rows.Count.ToString() + " records read!");

                                    if (dtProduct_Option_Value == null) { dtProduct_Option_Value = JsonConvert.DeserializeObject<DataTable>(ocAnswer.result.ToString()); }
                                    else { foreach (DataRow dr in dtTemp.Rows) { dtProduct_Option_Value.Rows.Add(dr.ItemArray); } }
                                }
                                ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Ready;
                                if (dtProduct_Option_Value == null) { dtProduct_Option_Value = new DataTable(); }
                            }
                            catch (Exception e) { Logger.RegisterMessage(this, e.Message); ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Ready; if (dtProduct_Option_Value == null) { dtProduct_Option_Value = new DataTable(); } }

                            for (int iov = 0; iov < catalog.options.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Option po = catalog.options[iov];

                                if (IsOnlyUpdate || IsOnlyNewProducts)
                                {
                                    DataRow[] dr = dtOption.Select();
                                    if (dr.Length != 0)
                                        dr = dtOption.Select("option_id = '" + po.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtOption.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO `" + StringOption0 + "option`(option_id, type, sort_order) VALUES ({0},'{1}',{2})", po.option_id, po.type, po.sort_order), true);

                                Option_Description pod = catalog.option_descriptions.Find(item => item.option_id == po.option_id);
                                if (pod != null)
                                {
                                    for (int j = 1; j < langList.Count; j++)
                                    {
                                        try
                                        {
                                            if (IsOnlyUpdate || IsOnlyNewProducts)
                                            {
                                                DataRow[] dr = dtOption_Description.Select();
                                                if (dr.Length != 0)
                                                    dr = dtOption_Description.Select("option_id = '" + pod.option_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "'");
                                                if (dr.Length != 0)
                                                {
                                                    dt = dtOption_Description.Clone();
                                                    dt.Rows.Add(dr[0].ItemArray);
                                                }
                                                else dt.Rows.Clear();
                                            }
                                            else dt = new DataTable();

                                            if (dt.Rows.Count > 0)
                                            {
                                                if (string.IsNullOrEmpty(pod.descriptions.descriptionDict[langDict[langList[j]]].name)) continue;

                                                OCQuery(String.Format("UPDATE " + StringOption0 + "option_description SET name = '{2}' WHERE option_id = {0} AND language_id = {1}", pod.option_id, langList[j], EscapeOptionText(pod.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                            }
                                            else
                                                OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_description(option_id, language_id, name) VALUES ({0},{1},'{2}')", pod.option_id, langList[j], EscapeOptionText(pod.descriptions.descriptionDict[langDict[langList[j]]].name)), true);
                                        }
                                        catch (Exception e) { Logger.RegisterMessage(this, e.Message + "\r\noption_description4"); }
                                    }
                                }
                                #endregion
                            }
                            for (int iov = 0; iov < catalog.option_values.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Option_Value ov = catalog.option_values[iov];

                                if (IsOnlyUpdate || IsOnlyNewProducts)
                                {
                                    DataRow[] dr = dtOption_Value.Select();
                                    if (dr.Length != 0)
                                        dr = dtOption_Value.Select("option_value_id = '" + ov.option_value_id.ToString("0") + "' AND option_id = '" + ov.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtOption_Value.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                if (dt.Rows.Count <= 0)
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_value(option_value_id, option_id, image, sort_order) VALUES({0},{1},'{2}',{3})", ov.option_value_id, ov.option_id, ov.image, ov.sort_order));

                                Option_Value_Description ovd = catalog.option_value_descriptions.Find(item => item.option_value_id == ov.option_value_id);
                                if (ovd != null)
                                {
                                    for (int j = 1; j < langList.Count; j++)
                                    {
                                        try
                                        {
                                            if (IsOnlyUpdate || IsOnlyNewProducts)
                                            {
                                                DataRow[] dr = dtOption_Value_Description.Select();
                                                if (dr.Length != 0)
                                                    dr = dtOption_Value_Description.Select("option_value_id = '" + ovd.option_value_id.ToString("0") + "' AND language_id = '" + langList[j].ToString("0") + "' AND option_id = '" + ovd.option_id.ToString("0") + "'");
                                                if (dr.Length != 0)
                                                {
                                                    dt = dtOption_Value_Description.Clone();
                                                    dt.Rows.Add(dr[0].ItemArray);
                                                }
                                                else dt.Rows.Clear();
                                            }
                                            else dt = new DataTable();

                                            if (dt.Rows.Count > 0)
                                            {
                                                // Here a failing lookup of a language's text is
                                                // logged with its index and that language is
                                                // skipped; a language ID absent from langDict makes
                                                // the indexer throw.
                                                try
                                                { if (string.IsNullOrEmpty(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)) continue; }
                                                catch (Exception) { Logger.RegisterMessage(this, "index:" + j); continue; }

                                                OCQuery(String.Format("UPDATE " + StringOption0 + "option_value_description SET name = '{3}' WHERE option_value_id = {0} AND language_id = {1} AND option_id = {2}", ovd.option_value_id, langList[j], ovd.option_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                            }
                                            else
                                                OCQuery(String.Format("INSERT INTO " + StringOption0 + "option_value_description(option_value_id, language_id, option_id, name) VALUES({0},{1},{2},'{3}')", ovd.option_value_id, langList[j], ovd.option_id, EscapeOptionText(ovd.descriptions.descriptionDict[langDict[langList[j]]].name)));
                                        }
                                        catch (Exception e) { Logger.RegisterMessage(this, e.Message + "\r\noption_value_description5"); }
                                    }
                                }
                                #endregion
                            }
                            for (int iov = 0; iov < catalog.product_options.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();

                                Product_Option po = catalog.product_options[iov];

                                if (IsOnlyUpdate)
                                {
                                    DataRow[] dr = dtProduct_Option.Select();
                                    if (dr.Length != 0)
                                        dr = dtProduct_Option.Select("product_option_id = '" + po.product_option_id.ToString("0") + "' AND product_id = '" + po.product_id.ToString("0") + "' AND option_id = '" + po.option_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtProduct_Option.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                // An existing product option gets its option_value column set.
                                // Otherwise the product's rows for this option are deleted and one
                                // is inserted.
                                if (dt.Rows.Count > 0)
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option SET option_value = '{3}' WHERE product_option_id ={0} AND product_id ={1} AND option_id={2}", po.product_option_id, po.product_id, po.option_id, po.option_value));
                                else
                                {
                                    OCQuery(String.Format("DELETE FROM " + StringOption0 + "product_option WHERE product_id ={1} AND option_id={2}", po.product_option_id, po.product_id, po.option_id, po.option_value, po.required));
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option(product_option_id, product_id, option_id, option_value, required) VALUES({0},{1},{2},'{3}',{4})", po.product_option_id, po.product_id, po.option_id, po.option_value, po.required));
                                }
                                #endregion
                            }

                            //update product options values

                            foreach (DataRow dr in GlobalData.ExecuteDataset("SELECT ID AS product_id FROM Goods WHERE Goods.GroupID IN " + GroupFilter + usability).Tables[0].Rows)
                            {
                                if (!ignoreProductID.Contains(Convert.ToInt32(dr[0])))
                                {
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value SET quantity = 0 WHERE product_id={0}", dr[0].ToString()));
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product SET quantity = 0 WHERE product_id={0}", dr[0].ToString()));
                                }
                            }
                            // Quantities were zeroed just before, so each value row and each
                            // product ends with the warehouse total from this catalog.
                            for (int iov = 0; iov < catalog.product_option_values.Count; iov++)
                            {
                                #region ++
                                Application.DoEvents();
                                if (iov.ToString("0").EndsWith("00")) ServerMessage = string.Format("Option {0} from {1}", iov, catalog.product_option_values.Count);
                                Product_Option_Value ov = catalog.product_option_values[iov];

                                if (IsOnlyUpdate)
                                {
                                    DataRow[] dr = dtProduct_Option_Value.Select();
                                    if (dr.Length != 0)
                                        dr = dtProduct_Option_Value.Select("product_option_id = '" + ov.product_option_id.ToString("0") + "' AND product_id = '" + ov.product_id.ToString("0") + "' AND option_id = '" + ov.option_id.ToString("0") + "' AND option_value_id = '" + ov.option_value_id.ToString("0") + "'");
                                    if (dr.Length != 0)
                                    {
                                        dt = dtProduct_Option_Value.Clone();
                                        dt.Rows.Add(dr[0].ItemArray);
                                        ov.product_option_value_id = Convert.ToInt32(dr[0]["product_option_value_id"]);
                                    }
                                    else dt.Rows.Clear();
                                }
                                else dt = new DataTable();

                                // Written as in the 2.x path: an existing row gets its quantity,
                                // and any other is deleted by ID and inserted whole.
                                if (dt.Rows.Count > 0)
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product_option_value SET quantity = {5} WHERE product_option_value_id = {0}",
                                        ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));
                                else
                                {
                                    OCQuery(String.Format("DELETE FROM " + StringOption0 + "product_option_value WHERE product_option_value_id = {0}", ov.product_option_value_id));
                                    OCQuery(String.Format("INSERT INTO " + StringOption0 + "product_option_value(product_option_value_id,product_option_id,product_id,option_id,option_value_id,quantity,subtract,price,price_prefix,points,points_prefix,weight,weight_prefix) VALUES({0},{1},{2},{3},{4},{5},{6},{7},'{8}',{9},'{10}',{11},'{12}')"
                                        , ov.product_option_value_id, ov.product_option_id, ov.product_id, ov.option_id, ov.option_value_id, ov.quantity
                                        , ov.subtract, ov.price, ov.price_prefix, ov.points, ov.points_prefix, ov.weight, ov.weight_prefix
                                        ));
                                }

                                try
                                {
                                    // As in the 2.x path, a good with no catalog product leaves p
                                    // null and the empty catch skips the product update.
                                    Product p = catalog.products.Find(item => item.product_id_ex == ov.product_id_ex);
                                    OCQuery(String.Format("UPDATE " + StringOption0 + "product SET quantity = {0} WHERE product_id = {1}", p.quantity, p.product_id));
                                }
                                catch { }
                                #endregion
                            }
                            break;
                    }
                }
            }
            #endregion
        }

        /// <summary>
        /// Prepares text for a single-quoted literal in the shop's SQL. Null becomes empty, each
        /// backslash is doubled and then each quote is doubled, so A'B\C becomes A''B\\C.
        /// </summary>
        private static string EscapeOptionText(string value)
        {
            return (value ?? "").Replace("\\", "\\\\").Replace("'", "''");
        }
    }
}
