/*
 * Uploads goods and stock quantities from the local warehouse database to the CloudCart service in
 * batches of at most 300 records. Each export reads DataTables through DatabaseRepository, turns
 * each row into a model object, and sends a batch through CloudCartRepository.SendRequest whenever
 * 300 records have gathered, then sends the remainder with IsLast set. The IsFirst and IsLast
 * flags on the reused batch object mark where the sequence of requests begins and ends. Progress
 * and errors go to the server log, and the active state is set to CPU_DISK while work runs and
 * back to IDLE only after a fully successful run.
 */
namespace ImportExportCloudCart.Application.Managers
{
    using global::ImportExportCloudCart.Application.Helpers;
    using global::ImportExportCloudCart.Application.Infrastructure;
    using global::ImportExportCloudCart.Models.ApplicationModels;
    using global::ImportExportCloudCart.Models.CloudCartModels;
    using static Telbebex.Common.CommonModule;
    using Nomenclature = Telbebex.Nomenclatures.Nomenclature;
    using TelbebexUtilityCenter;
    using TelbebexUtilityCenter.Managers;
    using TelbebexUtilityCenter.Managers.Wrappers;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using System.Threading;
    using Application = System.Windows.Forms.Application;

    /// <summary>
    /// Keeps no per-call state in fields; each export builds its batch objects locally, so the two
    /// exports share only the injected managers and repository.
    /// </summary>
    internal class ExportManager
    {
        #region Fields

        private readonly IServerLogManager _serverLogManager;
        private readonly ITranslateManager _translateManager;
        private readonly IActiveStateManager _activeStateManager;
        private readonly DatabaseRepository _databaseRepository;
        /// <summary>
        /// Batch size for both exports: a request is sent each time this many goods or store items
        /// have been collected.
        /// </summary>
        private const int MaxCount = 300;
        private const int CloudCartGoodsCount = 500;

        #endregion

        #region Constructors

        /// <summary>
        /// Keeps the given collaborators as they are, with no null checks.
        /// </summary>
        public ExportManager(IServerLogManager serverLogManager, 
            ITranslateManager translateManager,
            IActiveStateManager activeStateManager, 
            DatabaseRepository databaseRepository)
        {
            _serverLogManager = serverLogManager;
            _translateManager = translateManager;
            _activeStateManager = activeStateManager;
            _databaseRepository = databaseRepository;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Export Goods
        /// </summary>
        public void ExportGoods(ExportParameters exportParameters)
        {
            // Any exception in the body, including a cast or parse failure on one row, ends the
            // whole export and is logged with the strErrorExportGoods prefix; batches already sent
            // stay sent.
            try
            {
                // sendedCount counts goods placed into batches so far, and j is the write index
                // inside the current batch array, reset to 0 after each send.
                var sendedCount = 0;
                var groupID = 0;
                var j = 0;

                var good = new Good();
                // One Goods container is reused for every batch; only its GoodsArr and flags
                // change between sends.
                var goods = new Goods();
                goods.CompareBy = CompareBy.Barcode;
                TObject currentObject;

                DataRow[] filterRow;
                DataTable dtGroups = new DataTable();
                DataTable dtStore = new DataTable();
                DataTable dtGoods = new DataTable();

                #region Получение данных
                var groups = exportParameters.GoodsGroupList;
                // A nonzero result from the lookup of the requested object leads to a second Find
                // with 1L before the current object is read.
                if (((Nomenclature)GlobalData.WHPro.objects).Find(exportParameters.Object, false) != 0)
                    ((Nomenclature)GlobalData.WHPro.objects).Find(1L);

                currentObject = GlobalData.WHPro.objects.Object;
                dtGroups = _databaseRepository.GetAllGoodsGroups();
                dtGoods = _databaseRepository.GetGoods(exportParameters.GoodsGroupList);
                // The store rows are filtered by price, goods groups, object groups and the
                // zero-quantity flag, and are summed per good further down.
                dtStore = _databaseRepository.GetStore(exportParameters.Price, exportParameters.GoodsGroupList, exportParameters.ObjectsGroupsList, exportParameters.IgnoreZeroStoreQuantity);
                #endregion

                // The first batch array is sized to the smaller of 300 and the row count, so a
                // table of 120 goods gets a 120-slot array with no null slots left over.
                if (dtGoods.Rows.Count > MaxCount) goods.GoodsArr = new Good[MaxCount];
                else goods.GoodsArr = new Good[dtGoods.Rows.Count];

                _activeStateManager.ChangeActiveState(ServerActiveState.CPU_DISK);

                goods.IsFirst = true;                

                foreach (DataRow row in dtGoods.Rows)
                {
                    // Pumps pending window messages of the calling thread between rows so the
                    // interface keeps responding during a long export.
                    Application.DoEvents();

                    good = new Good();

                    double parsedValue = 0.0;
                    string groupCode = string.Empty;
                    good.ID = row["ID"].ToString();
                    good.Code = row["Code"].ToString();
                    good.BarCode1 = row["Barcode1"].ToString();
                    good.BarCode2 = row["BarCode2"].ToString();
                    good.BarCode3 = row["BarCode3"].ToString();
                    good.Catalog1 = row["Catalog1"].ToString();
                    good.Catalog2 = row["Catalog2"].ToString();
                    good.Catalog3 = GetCatalog3(new string[]{row["Catalog1"].ToString(), row["Catalog2"].ToString(), row["Catalog3"].ToString()});
                    // The row's Name2 column, trimmed, becomes Name, while its Name column becomes
                    // Name2.
                    good.Name = row["Name2"].ToString().Trim();
                    good.Name2 = row["Name"].ToString();
                    good.Measure1 = row["Measure1"].ToString();
                    good.Measure2 = row["Measure2"].ToString();
                    // The filter is built by concatenating the ID text, so it expects a numeric
                    // ID; each matching store row adds its Qtty, for example rows of 2 and 3.5
                    // give 5.5, and no rows give 0.
                    var rowsByStore = dtStore.Select("GoodID = " + good.ID);
                    double qtty = 0;
                    foreach (var qRow in rowsByStore)
                    {
                        qtty += Double.Parse(qRow["Qtty"].ToString());
                    }
                    // Double.Parse above reads with the current culture, while the total is
                    // written with the invariant culture so its decimal separator is always a dot.
                    good.Qtty = qtty.ToString(System.Globalization.CultureInfo.InvariantCulture);

                    // Empty or unparsable numeric cells are skipped, leaving the Good's default
                    // value for that field.
                    if (Double.TryParse(row["Ratio"].ToString(), out parsedValue))
                        good.Ratio = parsedValue;
                    if (Double.TryParse(row["PriceIn"].ToString(), out parsedValue))
                        good.PriceIn = parsedValue;
                    if (Double.TryParse(row["PriceOut1"].ToString(), out parsedValue))
                    {
                        // When the database prices exclude VAT, each selling price is multiplied
                        // by 1.2, so 10.00 becomes 12.00; the same rule repeats for PriceOut1
                        // through PriceOut10.
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut1 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut2"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut2 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut3"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut3 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut4"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut4 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut5"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut5 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut6"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut6 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut7"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut7 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut8"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut8 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut9"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut9 = parsedValue;
                    }

                    if (Double.TryParse(row["PriceOut10"].ToString(), out parsedValue))
                    {
                        parsedValue = _databaseRepository.PricesIncludeVAT ? parsedValue : parsedValue * 1.2;
                        good.PriceOut10 = parsedValue;
                    }
                    double minQtty;
                    if (Double.TryParse(row["MinQtty"].ToString(), out minQtty)) good.MinQtty = minQtty;
                    double normalQtty;
                    if (Double.TryParse(row["NormalQtty"].ToString(), out normalQtty)) good.NormalQtty = normalQtty;
                    good.Description = row["Description"].ToString();
                    // Convert.ToInt32 throws on DBNull or non-numeric values, which ends the whole
                    // export through the outer catch.
                    good.Type = Convert.ToInt32(row["Type"]);
                    good.IsRecipe = Convert.ToInt32(row["IsRecipe"]) != 0;
                    good.IsVeryUsed = Convert.ToInt32(row["IsVeryUsed"]) != 0;
                    good.TaxGroup = Convert.ToInt32(row["TaxGroup"]);
                    good.Deleted = Convert.ToInt32(row["Deleted"]);

                    // The good's GroupID is looked up in the full groups table; with a match, its
                    // hierarchical code builds the name path, otherwise the path comes from
                    // GlobalData.WHGroups[1] and GroupID becomes -1.
                    filterRow = dtGroups.Select(string.Format("ID = {0}", row["GroupID"]));
                    if (filterRow.Length > 0)
                    {
                        groupCode = filterRow[0]["Code"].ToString();
                        
                        good.GoodGroupPath = GetGroupNamePath(dtGroups, groupCode, out groupID);
                        good.GroupID = groupID;
                    }
                    else
                    {
                        good.GoodGroupPath = GlobalData.WHGroups[1];
                        good.GroupID = -1;
                    }
                    goods.GoodsArr[j] = good;
                    j++;
                    sendedCount++;
                    // Sends once 300 goods have gathered. With 650 goods, sends happen at 300 and
                    // 600, the next arrays get 300 and then 50 slots, and the last 50 go out in
                    // the final send after the loop.
                    if (sendedCount % MaxCount == 0)
                    {
                        var responseByte = CloudCartRepository.SendRequest(SyncType.UploadProducts, 0, 0, XML.Serialize(goods));
                       
                        // Every batch after the first one goes out with IsFirst false.
                        goods.IsFirst = false;
                        string resXMLString = Encoding.UTF8.GetString(responseByte);
                        Message messageResult = XML.Deserialize<Message>(resXMLString);
                        // An error status from the service stops the export at once; the remaining
                        // rows are not sent and SaveLastSentID is not called.
                        if (messageResult != null && messageResult.Status == MessageStatus.Error)
                        {
                            _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, messageResult.Text, false);
                            return;
                        }

                        Application.DoEvents();
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.OK, _translateManager.GetTranslate("strGoodExported"), false);
                        // The next array is sized to the rows still left, capped at 300; when the
                        // row count is an exact multiple of 300 this yields an empty array, which
                        // is what the final send then carries.
                        if (dtGoods.Rows.Count - sendedCount < MaxCount) goods.GoodsArr = new Good[dtGoods.Rows.Count - sendedCount];
                        else goods.GoodsArr = new Good[MaxCount];
                        j = 0;

                    }           
                }
                // The final send happens only when there was at least one good; it always has
                // IsLast true, and IsFirst is true when the row count is at most 300.
                if (dtGoods.Rows.Count > 0)
                {

                    if (dtGoods.Rows.Count > MaxCount)
                    {
                        goods.IsFirst = false;
                        goods.IsLast = true;
                    }
                    else
                    {
                        goods.IsFirst = true;
                        goods.IsLast = true;
                    }
                    var response = CloudCartRepository.SendRequest(SyncType.UploadProducts, 0, 0,
                    XML.Serialize(goods));                   

                    string resXMLString = Encoding.UTF8.GetString(response);
                    Message mess = XML.Deserialize<Message>(resXMLString);
                    if (mess != null && mess.Status == MessageStatus.Error)
                    {
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, mess.Text, false);
                        return;
                    }
                    // Reached only after the service has accepted the final batch.
                    _databaseRepository.SaveLastSentID();
                }

                Application.DoEvents();
                // Also reached with an empty goods table, in which case no request was sent.
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.OK, _translateManager.GetTranslate("strGoodExported"), false);                

                _activeStateManager.ChangeActiveState(ServerActiveState.IDLE);
            }
            catch (Exception er)
            {
                _serverLogManager.WriteMessageWithColor(MessageType.Error, string.Format("{0}{1}{2}", _translateManager.GetTranslate("strErrorExportGoods"), Environment.NewLine, er.Message), false);
            }
        }

        /// <summary>
        /// Синхронизация складов
        /// </summary>
        internal void ExportStore(ExportParameters exportParameters)
        {
            // Follows the same batch protocol as the goods export, but each failed send is retried
            // once after a 30-second pause, and an empty table ends the export with a warning.
            try
            {
                var sendedCount = 0;
                var j = 0;
                var store = new global::ImportExportCloudCart.Models.CloudCartModels.Store();
                var item = new Item();
                var groups = string.Empty;
                DataTable dtStore = new DataTable();

                _activeStateManager.ChangeActiveState(ServerActiveState.CPU_DISK);
                // A non-empty object groups list takes priority; the goods groups list is used
                // only when it is null or empty.
                if (!string.IsNullOrEmpty(exportParameters.ObjectsGroupsList))
                {
                    dtStore = _databaseRepository.GetStoreByObjectsGroups(exportParameters.ObjectsGroupsList, exportParameters.Price, exportParameters.PriceWithDiscount, exportParameters.IgnoreZeroStoreQuantity);
                }
                else
                {
                    dtStore = _databaseRepository.GetStoreByGoodsGroups(exportParameters.GoodsGroupList, exportParameters.Price, exportParameters.PriceWithDiscount, exportParameters.IgnoreZeroStoreQuantity);
                }

                #region Send to server
                // Returning here means no request at all, not even an IsLast batch, is sent for an
                // empty table.
                if (dtStore.Rows.Count == 0)
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Warning, _translateManager.GetTranslate("strNoStoreData"), false);
                    return;
                }

                if (dtStore.Rows.Count > MaxCount) store.ItemsArr = new Item[MaxCount];
                else store.ItemsArr = new Item[dtStore.Rows.Count];

                store.IsFirst = true;

                foreach (DataRow row in dtStore.Rows)
                {
                    // The casts unbox directly, so the ID, ObjectID, LotID and LotOrder columns
                    // must hold Int32 and Qtty must hold Double; any other type throws
                    // InvalidCastException and ends the export. GoodID is filled from the same ID
                    // column as ID.
                    item = new Item
                    {
                        ID = (int)(row["ID"]),
                        ObjectID = (int)(row["ObjectID"]),
                        GoodID = (int)(row["ID"]),
                        Qtty = (double)(row["Qtty"]),
                        Price = Double.Parse(row["Price"].ToString()),
                        DiscountPrice = Double.Parse(row["DiscountPrice"].ToString()),
                        Lot = row["Lot"].ToString(),
                        LotID = (int)row["LotID"],
                        LotOrder = (int)row["LotOrder"],
                        ObjectName = row["ObjectName"].ToString()
                    };
                    // GetTotalQuantityByGoodID is called once per row, so a good that appears in
                    // several rows is queried once for each of them.
                    item.TotalQtty = _databaseRepository.GetTotalQuantityByGoodID(item.GoodID);
                    // Same VAT adjustment as in the goods export, applied to both the price and
                    // the discount price.
                    item.Price = _databaseRepository.PricesIncludeVAT ? item.Price : item.Price * 1.2;
                    item.DiscountPrice = _databaseRepository.PricesIncludeVAT ? item.DiscountPrice : item.DiscountPrice * 1.2;
                    Application.DoEvents();

                    store.ItemsArr[j] = item;
                    j++;
                    sendedCount++;
                    // Batches are cut exactly as in the goods export: a send every 300 items, then
                    // a new array sized to the remainder, capped at 300.
                    if (sendedCount % MaxCount == 0)
                    {
                        var resByte = CloudCartRepository.SendRequest(SyncType.UploadStoreQuantities, 0, 0, XML.Serialize(store));
                        store.IsFirst = false;
                        string resXMLString = Encoding.UTF8.GetString(resByte);
                        Message messRes = XML.Deserialize<Message>(resXMLString);
                        if (messRes != null && messRes.Status == MessageStatus.Error)
                        {
                            // Thread.Sleep blocks the calling thread for 30 seconds, so no window
                            // messages are handled during the wait; the current batch is then sent
                            // once more and only that second reply decides whether the export
                            // stops.
                            Thread.Sleep(30000);
                            resByte = CloudCartRepository.SendRequest(SyncType.UploadStoreQuantities, 0, 0, XML.Serialize(store));
                        }
                        resXMLString = Encoding.UTF8.GetString(resByte);
                        messRes = XML.Deserialize<Message>(resXMLString);
                        if (messRes != null && messRes.Status == MessageStatus.Error)
                        {
                            _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, messRes.Text, false);
                            return;
                        }                        
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.OK, _translateManager.GetTranslate("strStoreExported"), false);
                        Application.DoEvents();
                        if (dtStore.Rows.Count - sendedCount < MaxCount) store.ItemsArr = new Item[dtStore.Rows.Count - sendedCount];
                        else store.ItemsArr = new Item[MaxCount];
                        j = 0;
                     
                    }
                }

                // Flags for the final send: a single batch is both first and last, otherwise it
                // closes the sequence begun by the earlier batches.
                if (dtStore.Rows.Count <= MaxCount)
                {
                    store.IsFirst = true;
                    store.IsLast = true;
                }
                else
                {
                    store.IsFirst = false;
                    store.IsLast = true;
                }

                var response = CloudCartRepository.SendRequest(SyncType.UploadStoreQuantities, 0, 0,
                    XML.Serialize(store));

                string resultXMLString = Encoding.UTF8.GetString(response);
                Message mess = XML.Deserialize<Message>(resultXMLString);
                if (mess != null && mess.Status == MessageStatus.Error)
                {
                    Thread.Sleep(30000);
                    response = CloudCartRepository.SendRequest(SyncType.UploadStoreQuantities, 0, 0,
                    XML.Serialize(store));
                }

                resultXMLString = Encoding.UTF8.GetString(response);
                mess = XML.Deserialize<Message>(resultXMLString);
                if (mess != null && mess.Status == MessageStatus.Error)
                {
                    // A final failure is written with WriteMessageWithColor and the
                    // strErrorExportStore prefix, whereas batch failures inside the loop go to the
                    // notification log.
                    _serverLogManager.WriteMessageWithColor(MessageType.Error, string.Format("{0}{1}{2}", _translateManager.GetTranslate("strErrorExportStore"), Environment.NewLine, mess.Text), false);
                    return;
                }                
                Application.DoEvents();
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.OK, _translateManager.GetTranslate("strStoreExported"), false);                
                #endregion
                _activeStateManager.ChangeActiveState(ServerActiveState.IDLE);
            }
            catch (Exception er)
            {
                // Cast, parse and repository exceptions from any row end up here, after which no
                // further batches are sent.
                _serverLogManager.WriteMessageWithColor(MessageType.Error, string.Format("{0}{1}{2}", _translateManager.GetTranslate("strErrorExportStore"), Environment.NewLine, er.Message), false);
            }
        }

        /// <summary>
        /// Catalog3 сформированный на основание Catalog1, Catalog2 и Catalog3 разделенных знаком |.
        /// Данный подход требуется из-за того что не понятно как работает разделитель категорий и группы
        /// и он может быть лишний могут быть не целые группы.
        /// </summary>
        private string GetCatalog3(string[] catalogs)
        {
            // Blank or whitespace-only entries are dropped, but kept entries are not trimmed. For
            // A, blank, C the result is A|C; when all three are blank a single space is returned.
            List<string> listCatalog = new List<string>();
            foreach (var catalog in catalogs)
                if (!string.IsNullOrEmpty(catalog.Trim()))
                    listCatalog.Add(catalog);
           
             if (listCatalog.Count == 0) return " ";
             else return string.Join("|", listCatalog.ToArray()); 
        }

        /// <summary>
        /// Builds a slash-separated path of group names from a code made of three-character
        /// segments, and returns through groupID the ID of the top-level group, not of the group
        /// the full code names.
        /// </summary>
        private string GetGroupNamePath(DataTable dt, string groupCode, out int groupID)
        {
            StringBuilder group = new StringBuilder();
            DataRow[] filterRow;
            // Codes shorter than three characters are matched whole. LIKE without wildcards
            // matches the exact text, so this finds the group whose code equals the first segment.
            if (groupCode.Length >= 3)
                filterRow = dt.Select(string.Format("CODE LIKE '{0}'", groupCode.Substring(0, 3)));
            else
                filterRow = dt.Select(string.Format("CODE LIKE '{0}'", groupCode));

            // If no group has that top-level code, filterRow is empty and indexing it throws,
            // which the caller's catch turns into a failed export.
            groupID = Convert.ToInt32(filterRow[0]["ID"]);
            group.Append(filterRow[0]["Name"].ToString());

            // Adds one name per further segment: for code 001002003 the prefixes 001002 and
            // 001002003 are looked up, giving Top/Middle/Leaf. Prefixes with no matching group are
            // skipped, and a trailing partial segment, as in a code of length 7, is ignored.
            for (var i = 6; i <= groupCode.Length; i += 3)
            {
                filterRow = dt.Select(string.Format("CODE LIKE '{0}'", groupCode.Substring(0, i)));
                if (filterRow.Length > 0)
                    group.Append(string.Format("/{0}", filterRow[0]["Name"]));
            }

            return group.ToString();
        }
        #endregion
    }
}
