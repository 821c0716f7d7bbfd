/*
 * Connects the warehouse database with a PrestaShop web service in both directions. StartWorking
 * opens the global warehouse and passes SendData and GetData to Schedule, which runs each job once
 * or on a timer. SendData resets the shared per-run state (catalog, ignored ids, group filter,
 * shop languages) and keeps the local goods groups that the shop also has as categories. It then
 * calls SelectOptions, which adds stock by option value to the catalog, and then SelectGoods.
 * GetData takes orders through GetOrderData, which works with helpers that match goods and
 * partners, check for existing operations and make receipts. The image helpers copy pictures into
 * per-extension folders, upload them and delete those folders.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Telbebex.Data;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using PrestaShopDataExchange.PrestaShopClient.Entities;
using PrestaShopDataExchange.PrestaShopClient.Factories;
using static Telbebex.Common.CommonModule;

namespace PrestaShopDataExchange
{
    /// <summary>
    /// Sends the goods of the groups in GoodsGroupsIDList (",1,2,") to a PrestaShop shop's web
    /// service (HTTPAddress …/api, key UserPassword) and books its orders in the warehouse: as sales
    /// (DocumentType mioInvoice) or customer orders. Settings: GoodsIDField1 the goods column sent
    /// as the reference, GoodsIDField the manufacturer's, MIPrice the price; OptionList the state
    /// of the orders to take, OptionList1 the state they get then; Option1-3 send the lot, serial
    /// number and location in stock as combinations; GlobalExchangeFolder holds the goods'
    /// pictures (good ID.jpg, .png, .gif).
    /// </summary>
    public partial class PrestaShopDataExchange : DeviceServer
    {
        /// <summary>
        /// Returned by ToString, so it is also the key under which Initialize registers the
        /// captions.
        /// </summary>
        public const string SERVER_TYPE_NAME = "PrestaShop Data Exchange";

        // The shop's order states (their ids) that OptionList and OptionList1 choose from.
        private static readonly string[] OrderStates = { "", "Awaiting check payment", "Payment accepted", "Processing in progress", "Shipped", "Delivered", "Canceled",
            "Refunded", "Payment error", "On backorder (paid)", "Awaiting bank wire payment", "Remote payment accepted", "On backorder (not paid)", "Awaiting Cash On Delivery" };
        /// <summary>
        /// The names of the per-extension folders and the picture files looked for; SendImages
        /// sends jpg with the content type image/jpeg.
        /// </summary>
        private static readonly string[] ImageExtensions = { "jpg", "jpeg", "png", "gif" };

        // The local group 1 stands for the shop's root category.
        private const int group1ID = 1;

        /// <summary>
        /// Static, so all instances share it; maps a shop language id to its ISO code and is
        /// rebuilt on each sending.
        /// </summary>
        private static Dictionary<int, string> langDict;
        private List<int> langList;
        /// <summary>
        /// Made anew by each SendData; SelectOptions adds option values and their descriptions to
        /// it.
        /// </summary>
        private Catalog catalog;
        /// <summary>
        /// GroupFilter is an SQL IN list built by SendData; usability is added to the SelectOptions
        /// query right after it and starts empty.
        /// </summary>
        private string GroupFilter, usability = "";
        private List<int> ignoreProductID;
        /// <summary>
        /// True when none of Option1-3 is set, so no option values are gathered.
        /// </summary>
        private bool noOptions;
        private DataTable dt;
        private Dictionary<int, int> attributeDictionary;
        /// <summary>
        /// ordersCount is the number that GetData shows as the orders taken.
        /// </summary>
        private int customersCount, productsCount, ordersCount;
        /// <summary>
        /// Set by StartWorking and again by GetData before orders are taken.
        /// </summary>
        private WarehousePro WHPro;
        private WarehouseProOperation operation;
        /// <summary>
        /// Each timer stays null unless its start type is ByTimer.
        /// </summary>
        private System.Timers.Timer sendTimer, getTimer;

        /// <summary>
        /// Reads the global warehouse's database on every access.
        /// </summary>
        private Database db => GlobalData.WHPro.dbApp;

        public PrestaShopDataExchange()
        {
            // The underscore flags share names with the settings this class reads, and each one is
            // set true.
            _AutoStart = _Enabled = _ServerName = _ServerType = _Started = true;
            _StartTypeSendData = _SendDataInterval = _StartTypeGetData = _GetDataInterval = _HTTPAddress = _UserPassword = true;
            _GoodsIDField = _GoodsIDField1 = _MIPrice = _DocumentType = _DocumentTypesList = _ServerObject = _OptionList = _OptionList1 = _GlobalExchangeFolder = true;
            _Option1 = _Option2 = _Option3 = _BoolOption0 = _BoolOption1 = _BoolOption3 = _BoolOption4 = true;
            // The two choices for DocumentType: book orders as sale invoices or as customer
            // orders.
            DocumentTypes = new List<MIOperation> { MIOperation.mioInvoice, MIOperation.Order };
            SupportedInterfaces = new List<Interfaces> { Interfaces.HTTP };
            // The full assembly name string, holding name, version, culture and key token.
            AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

        /// <summary>Registers the captions and the shop's order states (item name, the state's id as ImageIndex).</summary>
        public override void Initialize()
        {
            base.Initialize();
            string[,] captions =
            {
                { "Products", "Products", "Продукти" }, { "Categories", "Categories", "Категории" }, { "DocumentTypesList", "Data to send", "Данни за изпращане" },
                { "OptionList", "Orders to take", "Поръчки за приемане" }, { "OptionList1", "State of taken orders", "Статус на приетите поръчки" },
                { "BoolOption0", "Delete other combinations", "Изтриване на другите комбинации" }, { "BoolOption1", "Rebuild goods from the shop", "Нова номенклатура от магазина" },
                { "BoolOption3", "Only new products", "Само нови продукти" }, { "BoolOption4", "Minimal quantity and weight", "Минимално количество и тегло" },
                { "GoodsIDField1", "Reference field", "Поле за код" }, { "GoodsIDField", "Manufacturer field", "Поле за производител" },
                { "GoodsGroupsIDList", "Goods groups (,1,2,)", "Групи стоки (,1,2,)" },
            };
            SetPropertyAttribute("GoodsGroupsIDList", 0, true);
            // Each caption row gives a setting key with its English and Bulgarian text under this
            // server's name.
            for (int i = 0; i < captions.GetLength(0); i++)
            {
                GlobalData.GlobalTranslateManager[ToString()].en[captions[i, 0]] = captions[i, 1];
                GlobalData.GlobalTranslateManager[ToString()].bg[captions[i, 0]] = captions[i, 2];
            }
            GlobalData.ListViewOption = new ListView { MultiSelect = false, Scrollable = true, Height = 200, View = View.List };
            GlobalData.ListViewOption1 = new ListView { MultiSelect = false, Scrollable = true, Height = 200, View = View.List };
            // Starts at 1 to skip the empty entry, so the index equals the shop state id;
            // "Shipped" at index 4 gets ImageIndex 4.
            for (int state = 1; state < OrderStates.Length; state++)
            {
                GlobalData.ListViewOption.Items.Add(new ListViewItem(OrderStates[state]) { Name = LocaleString(OrderStates[state]), ImageIndex = state });
                GlobalData.ListViewOption1.Items.Add(new ListViewItem(OrderStates[state]) { Name = LocaleString(OrderStates[state]), ImageIndex = state });
            }
        }

        /// <summary>Opens the warehouse, then sends the goods and takes the orders now (OnlyOnce) or every interval of minutes (ByTimer).</summary>
        public override void StartWorking()
        {
            try
            {
                base.StartWorking();
                // Returns if the server is already running, so a second start does not open the
                // warehouse again or add timers.
                if (Started) return;
                GlobalData.WHProInit(true);
                // If init or nomenclature loading fails, it returns with Started still false.
                if (GlobalData.WHPro.Init() != WhProInitResult.Success || !GlobalData.WHPro.LoadNomenclatures(true)) return;
                WHPro = GlobalData.WHPro;
                Started = true;
                ServerActiveState = ServerActiveState.Running;
                Logger.RegisterMessage(this, "Started");
                // An OnlyOnce job runs here synchronously, so sending ends before orders are
                // taken.
                sendTimer = Schedule(StartTypeSendData, SendDataInterval, SendData);
                getTimer = Schedule(StartTypeGetData, GetDataInterval, GetData);
                // When neither job has a timer, the single runs are done and the server stops.
                if (sendTimer == null && getTimer == null) StopWorking();
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                // StopWorking sets Stopped first, and the Error state set next overwrites it.
                StopWorking();
                ServerActiveState = ServerActiveState.Error;
            }
        }

        public override void StopWorking()
        {
            // Guards against a repeated stop and the Stopped log message it would write.
            if (!Started) return;
            Started = false;
            sendTimer?.Stop();
            getTimer?.Stop();
            sendTimer = getTimer = null;
            base.StopWorking();
            // An assSWFMError state set elsewhere is kept; any other state becomes Stopped.
            if (ServerActiveState != ServerActiveState.assSWFMError) ServerActiveState = ServerActiveState.Stopped;
            Logger.RegisterMessage(this, "Stopped");
        }

        /// <summary>Runs a job now (OnlyOnce) or gives the timer that runs it every interval minutes (ByTimer).</summary>
        private System.Timers.Timer Schedule(StartTypes type, int interval, Action job)
        {
            // OnlyOnce runs the job and then returns null, because only ByTimer makes a timer.
            if (type == StartTypes.OnlyOnce)
                job();
            if (type != StartTypes.ByTimer)
                return null;
            // The interval is in minutes: 15 gives 900000 ms, and the Elapsed events run on thread
            // pool threads.
            var timer = new System.Timers.Timer(interval * 60000.0);
            timer.Elapsed += (sender, e) => job();
            timer.Start();
            return timer;
        }

        /// <summary>One sending: the catalog (categories the shop has, options in stock) is made anew, then the goods sent.</summary>
        private void SendData()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                // The invariant culture makes numbers convert with '.' whatever the machine's
                // culture is; the finally block puts the old culture back.
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                catalog = new Catalog();
                ignoreProductID = new List<int>();
                // ",1,2," gives "(0,1,2,0)", and the zeros make the outer commas valid SQL; an
                // empty list gives "(00)".
                GroupFilter = "(0" + GoodsGroupsIDList + "0)";
                langList = new List<int>();
                langDict = new Dictionary<int, string>();
                // Languages are read from the shop on each sending.
                foreach (language shopLanguage in new LanguageFactory(HTTPAddress, UserPassword, "").GetAll())
                {
                    langList.Add((int)shopLanguage.id);
                    langDict[(int)shopLanguage.id] = shopLanguage.iso_code;
                }
                // A local group is kept only if its ID is also a shop category id, and the same
                // number serves on both sides.
                List<long> shopCategories = new CategoryFactory(HTTPAddress, UserPassword, "").GetIds();
                foreach (DataRow row in GlobalData.ExecuteDataset("SELECT ID FROM goodsgroups").Tables[0].Rows)
                    if (shopCategories.Contains(Convert.ToInt32(row["ID"])))
                        catalog.categories.Add(new Category { category_id = Convert.ToInt32(row["ID"]), prestashop_id = Convert.ToInt32(row["ID"]) });
                SelectOptions();
                SelectGoods();
                // Counts catalog.products after SelectGoods has run.
                ServerMessage = string.Format("Goods sent: {0}", catalog.products.Count);
            }
            catch (Exception ex)
            {
                // Any failure ends this sending at the failing step and is only logged; the next
                // timer tick starts again from scratch.
                Logger.RegisterMessage(this, ex);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        private void GetData()
        {
            WHPro = GlobalData.WHPro;
            GetOrderData();
            ServerMessage = string.Format("Orders taken: {0}", ordersCount);
        }

        /// <summary>
        /// The goods' stock by option value: Lot, SerialNo and Location (those that Option1-3 name)
        /// joined with '-', each a value of the shop's attribute group that has a value of that name.
        /// </summary>
        private void SelectOptions()
        {
            // Columns keep the order Lot, SerialNo, Location; with Option1 and Option3 set, the
            // name is Lot + '-' + Location.
            string[] columns = new[] { string.IsNullOrEmpty(Option1) ? null : "Lot", string.IsNullOrEmpty(Option2) ? null : "SerialNo", string.IsNullOrEmpty(Option3) ? null : "Location" }.Where(c => c != null).ToArray();
            noOptions = columns.Length == 0;
            if (noOptions) return;
            // The shop's option values are read once per sending and searched in memory for each
            // row.
            List<product_option_value> shopValues = new ProductOptionValueFactory(HTTPAddress, UserPassword, "").GetAll();
            // Sums the positive stock of goods in the filtered groups for each good and option
            // combination, so lot "L1" at location "A3" gives the name "L1-A3".
            foreach (DataRow row in GlobalData.ExecuteDataset("SELECT GoodID, " + string.Join(" + '-' + ", columns) + " AS name, SUM(Qtty) AS quantity FROM Store, Lots, Goods WHERE Lots.ID = Store.LotID AND Qtty > 0 " +
                "AND Store.GoodID = Goods.ID AND Goods.GroupID IN " + GroupFilter + usability + " GROUP BY GoodID, " + string.Join(", ", columns)).Tables[0].Rows)
            {
                string name = Convert.ToString(row["name"]);
                // Takes the first shop value with the same name; with no match the option key is
                // 0.
                product_option_value shopValue = shopValues.Find(v => v.name.value == name);
                // The quantity is truncated by the int cast, so 2.7 becomes 2.
                catalog.product_option_values.Add(new Product_Option_Value { product_id = Convert.ToInt32(row["GoodID"]), option_key = (int)(shopValue?.id_attribute_group ?? 0), option_value_key = name, quantity = (int)Convert.ToDouble(row["quantity"]) });
                // Keeps one description per distinct name, even when several goods share it.
                if (!catalog.option_value_descriptions.Exists(d => d.option_value_key == name))
                    catalog.option_value_descriptions.Add(new Option_Value_Description { option_value_key = name, name = name });
            }
        }

        /// <summary>
        /// The warehouse's good of a shop product: the good whose reference column (GoodsIDField1)
        /// holds the product's reference, else the good of its id, else a new good made from it; 0 for none.
        /// </summary>
        private int GetGoodID(product shopProduct)
        {
            if (shopProduct == null) return 0;
            // GoodsIDField1 names a TGood field; with no such field there is no reference lookup
            // and a new good gets no reference.
            FieldInfo referenceField = typeof(TGood).GetField(GoodsIDField1.ToString());
            // Reloads the goods so that goods added earlier in the same run are found by the
            // reference search.
            WHPro.goods.Load(false);
            DataRow good = WHPro.goods.NomenclatureDataSet.Tables[0].AsEnumerable().FirstOrDefault(r => referenceField != null && !string.IsNullOrEmpty(shopProduct.reference) && Convert.ToString(r[referenceField.Name]) == shopProduct.reference);
            if (good != null) return Convert.ToInt32(good["ID"]);
            // With no reference match, it looks up the shop product's id as a good (0 when that id
            // is null).
            if (WHPro.goods.Find(shopProduct.id ?? 0) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind) return WHPro.goods.Good.ID;

            // A null default category goes to group1ID; category 1 already equals group1ID.
            long group = shopProduct.id_category_default == 1 ? group1ID : shopProduct.id_category_default ?? group1ID;
            // Code is the highest code plus 1, and the name falls back to the reference, then to
            // ""; a group that is not in goodsgroups is replaced by group1ID.
            object newGood = new TGood { Code = (WHPro.goods.GetMaxCode() + 1).ToString(), Name = shopProduct.name.value ?? shopProduct.reference ?? "", Measure1 = "pcs", PriceOut1 = (double)shopProduct.price, VATGroupID = 1,
                GroupID = Convert.ToInt32(GlobalData.ExecuteScalar("SELECT COUNT(*) FROM goodsgroups WHERE ID = ?", group)) > 0 ? (int)group : group1ID };
            // Kept as object so that, if TGood is a value type, SetValue changes the boxed
            // instance that is then cast back.
            referenceField?.SetValue(newGood, shopProduct.reference ?? "");
            WHPro.goods.Good = (TGood)newGood;
            WHPro.goods.Add(false);
            // After Add, the current good holds the ID of the good just added.
            return WHPro.goods.Good.ID;
        }

        /// <summary>Gives the category the next group code (AAA, AAB …), in the list's order, as its description.</summary>
        private void NewGroupCode(category category, ref string groupCode, List<category> categories)
        {
            // Stores the current code in the first description before moving the code forward for
            // the next category.
            category.description[0].Value = groupCode;
            char[] code = groupCode.ToCharArray();
            // Counts like an odometer: "AAZ" becomes "ABA", and "ZZZ" wraps to "AAA".
            for (int i = code.Length - 1; i >= 0 && ++code[i] > 'Z'; i--)
                code[i] = 'A';
            groupCode = new string(code);
        }

        /// <summary>Makes the order's customer (the partner of that code) the current partner, else partner 1.</summary>
        private void GetPartner(order order)
        {
            // Searches partners by the customer id as a code; when nothing is found, partner ID 1
            // becomes current.
            if (WHPro.partners.Find(order.id_customer.ToString(), false) == Telbebex.Nomenclatures.INomenclature.SearchResultsType.srtNone)
                WHPro.partners.Find(1);
        }

        private bool SaleExist(string note)
        {
            // True when a sale with exactly this note already exists.
            return Convert.ToInt32(GlobalData.ExecuteScalar("SELECT COUNT(*) FROM operations WHERE OperType = ? AND Note = ?", (int)TOperType.Sale, note)) > 0;
        }

        private bool OrderExist(string note)
        {
            // True when an order operation with exactly this note already exists.
            return Convert.ToInt32(GlobalData.ExecuteScalar("SELECT COUNT(*) FROM operations WHERE OperType = ? AND Note = ?", (int)TOperType.Order, note)) > 0;
        }

        /// <summary>Makes the fiscal receipt of the operation's lines (those with a quantity) for this server.</summary>
        private void CreateReceipt(ref WarehouseProOperation operation0)
        {
            var receipt = new Receipt { CreatorID = ServerName, ReceiptType = MIReceiptType.mirtSale };
            foreach (DataRow line in operation0.baseOperation.OperationTable.Rows)
                if (Convert.ToDouble(line["Quantity"]) != 0)
                    receipt.ReceiptItems.Add(new ReceiptItem
                    {
                        Name = Convert.ToString(line["Name"]), Price = Convert.ToDecimal(line["PriceOut"]), Quantity = Convert.ToDecimal(line["Quantity"]),
                        TaxNumber = Convert.ToInt32(GlobalData.ExecuteScalar("SELECT v.Code FROM goods g, vatgroups v WHERE v.ID = g.TaxGroup AND g.ID = ?", line["GoodID"])),
                        TaxValue = Convert.ToDecimal(line["VATValue"]) * 100,
                    });
            GlobalData.Receipts.Add(receipt);
        }

        /// <summary>Copies the good's pictures (GlobalExchangeFolder/ID.jpg …) into the folder of their extension, to be sent.</summary>
        private void SelectProductImages(Product product)
        {
            if (string.IsNullOrEmpty(GlobalExchangeFolder)) return;
            foreach (string extension in ImageExtensions)
            {
                // A good with ID 42 is looked for as 42.jpg, 42.jpeg, 42.png and 42.gif.
                string file = Path.Combine(GlobalExchangeFolder, product.product_id + "." + extension);
                if (!File.Exists(file)) continue;
                Directory.CreateDirectory(Path.Combine(GlobalExchangeFolder, extension));
                // Copies into the folder of the same extension (png/42.png) and overwrites an
                // earlier copy.
                File.Copy(file, Path.Combine(GlobalExchangeFolder, extension, product.product_id + "." + extension), true);
            }
        }

        /// <summary>Uploads each picture of the extension folders as an image of the product its name gives.</summary>
        private void SendImages()
        {
            if (string.IsNullOrEmpty(GlobalExchangeFolder)) return;
            foreach (string extension in ImageExtensions.Where(e => Directory.Exists(Path.Combine(GlobalExchangeFolder, e))))
                foreach (string file in Directory.GetFiles(Path.Combine(GlobalExchangeFolder, extension)))
                {
                    try
                    {
                        string boundary = Guid.NewGuid().ToString("N");
                        // The file name without its extension is the product id, so png/42.png
                        // goes to …/images/products/42.
                        var request = (HttpWebRequest)WebRequest.Create(HTTPAddress.TrimEnd('/') + "/images/products/" + Path.GetFileNameWithoutExtension(file));
                        request.Method = "POST";
                        request.ContentType = "multipart/form-data; boundary=" + boundary;
                        // Basic authentication uses the key as the user name with an empty
                        // password ("key:" in Base64).
                        request.Headers[HttpRequestHeader.Authorization] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(UserPassword + ":"));
                        // The body has a single multipart part named image, and "jpg" is sent as
                        // image/jpeg.
                        byte[] head = Encoding.UTF8.GetBytes("--" + boundary + "\r\nContent-Disposition: form-data; name=\"image\"; filename=\"" + Path.GetFileName(file) +
                            "\"\r\nContent-Type: image/" + (extension == "jpg" ? "jpeg" : extension) + "\r\n\r\n"), tail = Encoding.UTF8.GetBytes("\r\n--" + boundary + "--\r\n");
                        byte[] image = File.ReadAllBytes(file);
                        using (Stream stream = request.GetRequestStream())
                        {
                            stream.Write(head, 0, head.Length);
                            stream.Write(image, 0, image.Length);
                            stream.Write(tail, 0, tail.Length);
                        }
                        // A failed request throws, and the catch logs that file and goes on with
                        // the next one.
                        request.GetResponse().Close();
                    }
                    catch (Exception ex)
                    {
                        Logger.RegisterMessage(this, "Image " + file + ": " + ex.Message);
                    }
                }
        }

        /// <summary>Removes the extension folders that SelectProductImages filled.</summary>
        private void ClearExtensionFolders()
        {
            if (string.IsNullOrEmpty(GlobalExchangeFolder)) return;
            foreach (string extension in ImageExtensions)
                if (Directory.Exists(Path.Combine(GlobalExchangeFolder, extension)))
                    Directory.Delete(Path.Combine(GlobalExchangeFolder, extension), true);
        }
    }
}
