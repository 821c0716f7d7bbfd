/*
 * Imports CloudCart goods and orders into the warehouse data held in GlobalData.WHPro.
 * GetAllProducts pages through the product list and passes each page to ImportGoods. ImportGoods
 * matches goods by barcode or SKU, creates the missing ones and records Telbebex-to-CloudCart ID
 * pairs in the shared ids dictionary. SynchronizeIds sends those pairs back and empties the
 * dictionary only after a reply without error. ImportOperations fetches orders since the last sync
 * date, creates partners and placeholder goods as needed, saves each order as a warehouse document
 * and then stores a new sync date.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Threading;
using System.Xml;
using ImportExportCloudCart.Application.Helpers;
using ImportExportCloudCart.Application.Infrastructure;
using ImportExportCloudCart.Models.ApplicationModels;
using ImportExportCloudCart.Models.CloudCartModels;
using static Telbebex.Common.CommonModule;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;
using TelbebexUtilityCenter.Operations;

namespace ImportExportCloudCart.Application.Managers
{
    internal partial class ImportManager
    {
        private readonly IServerLogManager _serverLogManager;
        private readonly ITranslateManager _translateManager;
        private readonly IActiveStateManager _activeStateManager;
        private readonly DatabaseRepository _databaseRepository;
        private const int MaxCount = 300;
        /// <summary>
        /// Page size of a CloudCart product request. GetAllProducts advances its offset by this
        /// amount and stops as soon as a page holds a different number of goods.
        /// </summary>
        private const int CloudCartGoodsCount = 500;
        /// <summary>
        /// Maps Telbebex good IDs to CloudCart IDs, filled by ImportGoods. The first pair for a
        /// Telbebex ID wins and later duplicates are ignored. SynchronizeIds swaps in an empty
        /// dictionary only after the server answers without error.
        /// </summary>
        Dictionary<int, int> ids = new Dictionary<int, int>();


        /// <summary>
        /// Goods group table passed by reference to GetGoodGroupID for every created good, so that
        /// call may replace it between goods.
        /// </summary>
        DataTable dtGoodsGroups = new DataTable();
        /// <summary>
        /// Stores the services and reads all goods groups from the repository once, at construction
        /// time.
        /// </summary>
        public ImportManager(IServerLogManager serverLogManager,
            ITranslateManager translateManager, IActiveStateManager activeStateManager,
            DatabaseRepository databaseRepository)
        {
            _serverLogManager = serverLogManager;
            _translateManager = translateManager;
            _activeStateManager = activeStateManager;
            _databaseRepository = databaseRepository;
            dtGoodsGroups = _databaseRepository.GetAllGoodsGroups();
        }

        /// <summary>
        /// Requests products page by page, starting at offset 0 and adding 500 each time, until a
        /// page is not full. Example: 1200 goods need three requests, at offsets 0, 500 and 1000,
        /// and the third page of 200 ends the loop.
        /// </summary>
        internal void GetAllProducts(ImportParameters importParameters)
        {
            int start = 0;
            var serializedAllGoods = new byte[]{};
            Goods allGoods = new Goods();
            do
            {
                serializedAllGoods = CloudCartRepository.SendRequest(
                    SyncType.GetAllProducts, start, 0, "");
                // The response is decoded as UTF-8 and loaded into an XmlDocument. Malformed XML
                // throws here, and since this method has no catch, the exception ends the whole
                // paging loop.
                var xmlGoodsArr = System.Text.Encoding.UTF8.GetString(serializedAllGoods);
                XmlDocument document = new XmlDocument();
                document.LoadXml(xmlGoodsArr);
                allGoods = XML.Deserialize<Goods>(document.InnerXml);
                // A null result skips the import and also ends the loop, because the while test
                // then compares null with 500.
                if (allGoods !=null)
                {
                    ImportGoods(allGoods, importParameters);
                }

                start += CloudCartGoodsCount;
                // Pumps Windows Forms messages, then pauses one second before the next page is
                // requested.
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(1000);
            } while (allGoods?.GoodsArr.Length == CloudCartGoodsCount);
        }

        /// <summary>
        /// Matches each product by barcode or SKU. Known goods only record their ID pair; unknown
        /// goods are created and their IDs recorded too. An exception skips only that product and
        /// is logged.
        /// </summary>
        private void ImportGoods(Goods goodsArr, ImportParameters importParameters)
        {
            // Failures outside the per-product try are logged, and the page then ends without its
            // success message.
            try
            {
                string filterExpr = string.Empty;
                int count = 0;
                int telbebexID = 0;
                int cloudCartID = 0;
                // The compare mode comes from the received page, not from importParameters.
                CompareBy compareGoodsBy = goodsArr.CompareBy;
                foreach (Good cLGood in goodsArr.GoodsArr)
                {
                    try
                    {
                        // Barcode mode searches the Barcode1 column with BarCode1; every other
                        // mode searches Barcode2 with BarCode2. Quotes are escaped so that a value
                        // such as O'Neil stays one literal.
                        filterExpr = compareGoodsBy == CompareBy.Barcode ? "Barcode1 = '" + EscapeFilterValue(cLGood.BarCode1) + "'" :
                            "Barcode2 = '" + EscapeFilterValue(cLGood.BarCode2) + "'";
                        DataRow[] dataRowArray = GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select(filterExpr);
                        // A match needs a non-empty key and at least one row. In SKU mode the key
                        // is BarCode2. A mode that is neither Barcode nor SKU never matches, so
                        // every good in such a page is created.
                        if (((compareGoodsBy != CompareBy.Barcode) ? (compareGoodsBy == CompareBy.SKU && (!string.IsNullOrEmpty(cLGood.BarCode2) && 0 < dataRowArray.Length)) : (!string.IsNullOrEmpty(cLGood.BarCode1) && 0 < dataRowArray.Length)))
                        {
                            // The first column of the first matching row is taken as the Telbebex
                            // ID. A matched good only gets its ID pair recorded; no local data is
                            // changed.
                            telbebexID =(int) dataRowArray[0].ItemArray[0];
                            cloudCartID = Convert.ToInt32(cLGood.CloudCartID);
                            if (!ids.ContainsKey(telbebexID)) ids.Add(telbebexID, cloudCartID);
                        }
                        else
                        {
                            // The GoodGroupPath parts, split on '/', feed the group lookup below.
                            // Catalog3 holds up to three catalog names split on '|'.
                            string[] pathGroupList = cLGood.GoodGroupPath.Split(new char[] { '/' });
                            string[] groupsArr = cLGood.Catalog3.Split(new char[] { '|' });
                            // Empty and "-" entries become a single space, so no catalog field
                            // ends up empty.
                            for (int i = 0; i < groupsArr.Length; i++) if (string.IsNullOrEmpty(groupsArr[i]) || groupsArr[i].Equals("-")) groupsArr[i] = " ";
                            // Example: "Toys|-|Cars" gives Catalog1 "Toys", Catalog2 " " and
                            // Catalog3 "Cars". One or two parts fill from the left with spaces
                            // after them, and four or more parts blank all three fields.
                            switch (groupsArr.Length)
                            {
                                case 1:
                                    cLGood.Catalog1 = groupsArr[0];
                                    cLGood.Catalog2 = " ";
                                    cLGood.Catalog3 = " ";
                                    break;
                                case 2:
                                    cLGood.Catalog1 = groupsArr[0];
                                    cLGood.Catalog2 = groupsArr[1];
                                    cLGood.Catalog3 = " ";
                                    break;
                                case 3:
                                    cLGood.Catalog1 = groupsArr[0];
                                    cLGood.Catalog2 = groupsArr[1];
                                    cLGood.Catalog3 = groupsArr[2];
                                    break;
                                default:
                                    cLGood.Catalog1 = " ";
                                    cLGood.Catalog2 = " ";
                                    cLGood.Catalog3 = " ";
                                    break;
                            }

                            // Descriptions of 255 characters or more are cut to their first 250.
                            if (!(cLGood.Description.Length < 255)) cLGood.Description = cLGood.Description.Substring(0, 250);
                            // Qtty is parsed with the invariant culture, so "12.5" reads the same
                            // on every machine locale. GroupID is resolved from the path parts,
                            // with 3 and the shared group table passed in.
                            TGood tgood = new TGood()
                            {
                                Name = cLGood.Name,
                                DisplayName = cLGood.Name,
                                Code = cLGood.Code,
                                Description = cLGood.Description,
                                BarCode1 = cLGood.BarCode1,
                                BarCode2 = cLGood.BarCode2,
                                Catalog1 = cLGood.Catalog1,
                                Catalog2 = cLGood.Catalog2,
                                Catalog3 = cLGood.Catalog3,
                                PriceOut2 = cLGood.PriceOut2,
                                Qtty = double.Parse(cLGood.Qtty, System.Globalization.CultureInfo.InvariantCulture),
                                NominalQtty = cLGood.NormalQtty,
                                GroupID = _databaseRepository.GetGoodGroupID(ref dtGoodsGroups, pathGroupList, 3, null),
                                IsVeryUsed = true,
                                VATGroupID = 1
                            };
                            // The new good becomes the current WHPro good before Add and stays
                            // current afterwards. The delivery and the ID read below both rely on
                            // that.
                            GlobalData.WHPro.goods.Good = this.ValidateStringFields<TGood>(tgood);
                            GlobalData.WHPro.goods.Add();
                            // Stock is booked only for created goods, only when ImportQuantities
                            // is set and only for a quantity above zero. Matched goods never get a
                            // delivery.
                            if (importParameters.ImportQuantities && double.Parse(cLGood.Qtty, System.Globalization.CultureInfo.InvariantCulture) > 0)
                            {
                                ExecuteDeliveryOfGood(double.Parse(cLGood.Qtty, System.Globalization.CultureInfo.InvariantCulture), importParameters.ObjectName);
                            }

                            // The ID is read after Add, from the same current good.
                            telbebexID = GlobalData.WHPro.goods.Good.ID;
                            cloudCartID = Convert.ToInt32(cLGood.CloudCartID);
                            if (!ids.ContainsKey(telbebexID)) ids.Add(telbebexID, cloudCartID);
                            // Only created goods are counted for the success message; matched
                            // goods are not.
                            count++;

                            System.Windows.Forms.Application.DoEvents();
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failing product is logged and the loop goes on with the next one.
                        _serverLogManager.WriteMessageWithColor(MessageType.Error, ex.ToString());
                    }
                }

                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Success,
                    _translateManager.GetTranslate("strGoodImported") + string.Format(": {0}", count));
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteMessageWithColor(MessageType.Error, ex.ToString());
            }
        }

        /// <summary>
        /// Sends all collected ID pairs to CloudCart in a single request and logs the server's
        /// reply text. Errors and exceptions keep the pairs, so a later call sends them again
        /// together with any new ones.
        /// </summary>
        internal void SynchronizeIds()
        {
            try
            {
                SyncIds syncIds = new SyncIds();
                // The array is sized to the dictionary count and filled in enumeration order, one
                // SyncId per pair.
                syncIds.IdArray = new SyncId[ids.Count];
                SyncId syncId1;
                int i = 0;
                foreach (KeyValuePair<int, int> id in ids)
                {
                    syncId1 = new SyncId();
                    syncId1.TelbebexId = id.Key;
                    syncId1.CloudCartId = id.Value;
                    syncIds.IdArray[i] = syncId1; 
                    i++;
                }
                string xmlStr = XML.Serialize<SyncIds>(syncIds);
                byte[] serializedIds = CloudCartRepository.SendRequest(
                    SyncType.SyncIds, 0, 0, xmlStr);
                // The reply is decoded as ASCII, unlike the UTF-8 used for the product and order
                // responses.
                Message resultMessage = XML.Deserialize<Message>(System.Text.Encoding.ASCII.GetString(serializedIds));
                if (resultMessage.Status == MessageStatus.Error)
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, resultMessage.Text);
                    return;
                }
                // The pairs are dropped only here, after a reply that is not an error.
                ids = new Dictionary<int, int>();
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Info, resultMessage.Text);
            }
            catch (Exception ex)
            {
                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, ex.ToString());
            }
        }

        /// <summary>
        /// Books qtty of the current WHPro good into the object named objectName, with partner 1
        /// and the current time as the document date. It must run right after goods.Add, because
        /// the good is taken from WHPro's current selection and is not passed in.
        /// </summary>
        private void ExecuteDeliveryOfGood(double qtty, string objectName)
        {
            // Both selections fall back to ID 1 when the lookup fails, as SetObject and SetPartner
            // do.
            SetObject(objectName);
            SetPartner(1);
            DeliveryOperation deliveryOperation = new DeliveryOperation(GlobalData.WHPro);
            deliveryOperation.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);
            deliveryOperation.baseOperation.DocDate = DateTime.Now;
            deliveryOperation.baseOperation.DocNote = "Количество от CloudCart";
            deliveryOperation.AddByID(GlobalData.WHPro.goods.Good.ID, qtty);
            bool saveState = deliveryOperation.Save();
        }

        /// <summary>
        /// Fetches orders changed since the last sync date and saves each order whose status is
        /// wanted as a warehouse document. A new sync date is stored only after the whole list has
        /// been processed. Exceptions are logged and rethrown to the caller.
        /// </summary>
        internal void ImportOperations(ImportParameters importParameters)
        {
            try
            {
                SetObject(importParameters.ObjectName);
                string partners = string.Empty;
                string goodsXmlString = string.Empty;
                string operations = string.Empty;
                string xmlData;
                double lastSyncDate = _databaseRepository.GetLastSyncDate();
                var serializedOperations = new byte[] { };
                try
                {
                    // A failed request is logged and returns before the sync date is touched, so
                    // the next run fetches the same window again.
                    serializedOperations = CloudCartRepository.SendRequest(SyncType.SyncOrders, 0, lastSyncDate, "");
                }
                catch (Exception ex)
                {
                    _serverLogManager.WriteMessageWithColor(MessageType.Error, ex.ToString());
                    return;
                }

                xmlData = System.Text.Encoding.UTF8.GetString(serializedOperations);
                // An empty reply means nothing to import and also leaves the sync date unchanged.
                if (string.IsNullOrEmpty(xmlData))
                {
                    return;
                }

                XmlDocument document = new XmlDocument();
                document.LoadXml(xmlData);
                // Only the first Data element is read. Each known child keeps its outer XML, and
                // if a kind repeats, the last one wins.
                XmlNode xmlNode = document.GetElementsByTagName("Data").Item(0);
                if (xmlNode != null)
                {
                    foreach (XmlElement childNode in xmlNode.ChildNodes)
                    {
                        string str1 = childNode.OuterXml;
                        switch (childNode.LocalName)
                        {
                            case "Partners":
                                partners = str1;
                                break;
                            case "Goods":
                                goodsXmlString = str1;
                                break;
                            case "Operations":
                                operations = str1;
                                break;
                            // Any other child name only triggers a warning.
                            default:
                                _serverLogManager.WindowsNotificationWithColorLog(
                                    MessageType.Warning,
                                    _translateManager.GetTranslate("strNoDataImport"));
                                break;
                        }
                    }
                }
                else
                {
                    // Without a Data element, the raw reply is logged as an error and nothing is
                    // imported.
                    _serverLogManager.WriteMessageWithColor(MessageType.Error, xmlData);
                    return;
                }

                // A null result stops the import with a warning, and no sync date is saved.
                Operations operationsList = XML.Deserialize<Operations>(operations);
                if (operationsList == null)
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Warning,
                        _translateManager.GetTranslate("strErrorImportOperations"));
                    return;
                }

                int counter = 0;
                foreach (var operation in operationsList.OperArray)
                {
                    // An order is processed only if it is valid and its status, passed through the
                    // translator, appears in StatusesToProcess. The list therefore has to hold
                    // translated status names.
                    if (operation.IsValid &&
                        importParameters.StatusesToProcess.Contains(_translateManager
                            .GetTranslate(operation.OrderStatus.ToString())))
                    {
                        // Only MIOperation.Order is accepted. Any other DocumentType throws, and
                        // the outer catch logs and rethrows that exception.
                        WarehouseProOperation warehouseProOperation =
                            this.InitializeWHOperation(importParameters.DocumentType);
                        warehouseProOperation.Note = $@"{Common.GetDescription(operation.OrderStatus)}, Номер онлайн поръчка: {Convert.ToInt32(operation.DocumentUniqueCode)}";
                        warehouseProOperation.baseOperation.OperatorID = 1;
                        // DocumentUniqueCode must parse as an integer. It serves both as the
                        // document number and as the number shown in the note.
                        warehouseProOperation.baseOperation.DocNumber = Convert.ToInt32(operation.DocumentUniqueCode);
                        warehouseProOperation.baseOperation.ObjectID = GlobalData.WHPro.objects.Object.ID;
                        switch (importParameters.DocumentType)
                        {
                            case MIOperation.Order:
                                // The Unix time is converted to local time, and .Date drops the
                                // time of day.
                                warehouseProOperation.whPro.order.DocDate = UnixTimeStampToDateTime(operation.Date).Date;
                                break;
                            default:
                                warehouseProOperation.baseOperation.DocDate = UnixTimeStampToDateTime(operation.Date).Date;
                                break;
                        }
                        statusBarTag = UnixTimeStampToDateTime(operation.Date);
                        // An empty PartnerID uses partner 1.
                        if (operation.PartnerID == string.Empty)
                        {
                            warehouseProOperation.baseOperation.PartnerID = 1;
                        }
                        else
                        {
                            // A non-numeric PartnerID leads to a new partner, unless a partner
                            // with the customer's email already exists.
                            if (!int.TryParse(operation.PartnerID, out int partnerID))
                            {
                                ImportPartner(operation.PartnerID, operation);
                            }
                            DataRow[] dataRowArray = new DataRow[0];
                            // The partner is always found by customer email, even when PartnerID
                            // is numeric. No match falls back to ID 1.
                            dataRowArray =
                                GlobalData.WHPro.partners.NomenclatureDataSet.Tables[0].Select(
                                    $"Email = '{EscapeFilterValue(operation.Customer.Email)}'");
                            int foundPartnerID = dataRowArray.Length != 0 ? (int)dataRowArray[0]["ID"] : 1;
                            // The partner is selected in WHPro and also set on the document.
                            SetPartner(foundPartnerID);
                            warehouseProOperation.baseOperation.PartnerID = foundPartnerID;
                        }

                        foreach (OperationItem opItem in operation.OperationItems.OpItems)
                        {
                            // When the repository reports prices without VAT, the price is divided
                            // by 1.2, so 120 becomes 100. The result is written back into the
                            // item.
                            opItem.PriceOut = _databaseRepository.PricesIncludeVAT ? opItem.PriceOut : opItem.PriceOut/1.2;
                            // DiscountApplied is parsed with the invariant culture.
                            var discountApplied =
                                Convert.ToDouble(opItem.DiscountApplied,
                                    System.Globalization.CultureInfo.InvariantCulture);
                            // An item without a GoodID is booked against good 1.
                            if (opItem.GoodID == string.Empty)
                            {
                                // The price passed is the price plus the discount, and the
                                // discount is given as a percentage of that sum. Example: price 80
                                // with discount 20 gives 100 at 20 percent, which comes back to
                                // 80.
                                warehouseProOperation.AddByID(1, opItem.Qtty, (opItem.PriceOut + discountApplied),
                                    this.OperationDiscount(opItem.PriceOut, discountApplied));
                            }
                            else
                            {
                                DataRow[] dataRowArray = new DataRow[0];
                                // A non-numeric GoodID is treated as a product code. A placeholder
                                // good is created if the code is unknown, and the good is then
                                // found by Code.
                                if (!int.TryParse(opItem.GoodID, out int goodID))
                                {
                                    ImportGood(opItem.GoodID);
                                    dataRowArray =
                                        GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select(
                                            $"Code = '{EscapeFilterValue(opItem.GoodID)}'");
                                    // If no row is found, the item falls back to good 1.
                                    var id = dataRowArray.Length != 0 ? (int)dataRowArray[0]["ID"] : 1;
                                    warehouseProOperation.AddByID(id, opItem.Qtty,
                                        (opItem.PriceOut + discountApplied),
                                        this.OperationDiscount(opItem.PriceOut, discountApplied));
                                }
                                else
                                {
                                    // A numeric GoodID is looked up as a local ID, and an unknown
                                    // ID falls back to good 1.
                                    dataRowArray =
                                        GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select(
                                            $"ID = '{opItem.GoodID}'");
                                    var id = dataRowArray.Length != 0 ? (int)dataRowArray[0]["ID"] : 1;
                                    warehouseProOperation.AddByID(id, opItem.Qtty,
                                        (opItem.PriceOut + discountApplied),
                                        this.OperationDiscount(opItem.PriceOut, discountApplied));
                                }
                            }
                        }

                        // The CloudCart document number goes into the first source-number slot.
                        warehouseProOperation.baseOperation.DocSourceNumber[0] = operation.DocumentNumber;

                        // After a successful save, the base operation's note is stored against the
                        // order's type and number. A failed save is logged only when InvalidData
                        // carries a value.
                        if (warehouseProOperation.Save())
                        {
                            _databaseRepository.SetOperationNote(warehouseProOperation.whPro.order.OperType, warehouseProOperation.whPro.order.DocNumber,
                                warehouseProOperation.baseOperation.DocNote);
                        }
                        else
                        {
                            if (warehouseProOperation.InvalidData.HasValue) _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error,
                                warehouseProOperation.InvalidData.Value.ToString());
                        }

                        System.Windows.Forms.Application.DoEvents();
                        // Counts every processed order, whether or not its save succeeded.
                        counter++;
                    }
                }

                // Reached only if no exception occurred, so a failure part way through leaves the
                // old sync date in place.
                _databaseRepository.SaveLastSyncDate();
                _databaseRepository.SaveMessageInApplicationLog();

                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Success,
                    $@"{_translateManager.GetTranslate("strSaveTransaction")}: {counter}");
            }
            catch (Exception ex)
            {
                // Only the message is logged here; the exception itself is rethrown.
                _serverLogManager.WriteMessageWithColor(MessageType.Error, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Creates a partner from the order's customer and billing address, using code as both Code
        /// and Note1, group -1 and price group 1. It returns false when code is empty or a partner
        /// with the same email exists, and otherwise returns the result of Add.
        /// </summary>
        private bool ImportPartner(string code, Operation operation)
        {
            if (code == string.Empty)
                return false;
            DataRow[] dataRowArray = new DataRow[0];
            dataRowArray = GlobalData.WHPro.partners.NomenclatureDataSet.Tables[0].Select(
                $"Email = '{EscapeFilterValue(operation.Customer.Email)}'");
            if (dataRowArray.Length != 0) return false;
            var tpartner = new TPartner()
            {
                Code = code,
                Company = operation.Customer.Name,
                email = operation.Customer.Email,
                DisplayCompany = operation.Customer.Name,
                Disabled = false,
                PriceGroup = GoodPriceGroup.miPriceGroup1,
                GroupID = -1,
                Note1 = code,
                Address = operation.Billing_Address.Street,
                DisplayAddress = operation.Billing_Address.Street,
                City = operation.Billing_Address.City,
                DisplayCity = operation.Billing_Address.City,
                Phone = operation.Billing_Address.Phone,
                DisplayPhone = operation.Billing_Address.Phone
            };
            // The new partner becomes the current WHPro partner before Add.
            GlobalData.WHPro.partners.Partner = this.ValidateStringFields<TPartner>(tpartner);
            return GlobalData.WHPro.partners.Add();
        }

        /// <summary>
        /// Creates a placeholder good for an order item code, with "бр." as both units, ratio 1 and
        /// group -1. The name keeps the code without its first six characters, so "ABCDEF42" is
        /// named with "42". It returns false when code is empty or already used, and otherwise
        /// returns the result of Add.
        /// </summary>
        private bool ImportGood(string code)
        {
            if (code == string.Empty)
                return false;
            var tgood = new TGood();
            DataRow[] dataRowArray = new DataRow[0];
            dataRowArray = GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0].Select(
                $"Code = '{EscapeFilterValue(code)}'");
            if (dataRowArray.Length != 0) return false;
            tgood.Name = string.Format("CloudCart стока({0})", code.Remove(0, 6));
            tgood.DisplayName = string.Format("CloudCart стока({0})", code.Remove(0, 6));
            tgood.Code = code;
            tgood.Measure1 = "бр.";
            tgood.Measure2 = "бр.";
            tgood.Ratio = 1.0;
            tgood.VATGroupID = 1;
            tgood.GroupID = -1;
            tgood.Description = code;
            tgood.IsVeryUsed = true;
            GlobalData.WHPro.goods.Good = this.ValidateStringFields<TGood>(tgood);
            return GlobalData.WHPro.goods.Add();
        }

        /// <summary>
        /// Doubles single quotes so a value can sit inside a quoted DataTable.Select literal:
        /// O'Neil becomes O''Neil. Null stays null.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            return value?.Replace("'", "''");
        }

        /// <summary>
        /// Turns an absolute discount into a percentage of price plus discount. A price of zero or
        /// less gives 0. Example: discount 20 on price 80 gives 20 * 100 / 100 = 20.
        /// </summary>
        private double OperationDiscount(double priceOut, double discountApplied)
        {
            return priceOut > 0.0 ? discountApplied * 100.0 / (discountApplied + priceOut) : 0.0;
        }

        /// <summary>
        /// Treats the value as seconds since the Unix epoch in UTC and returns local time. For
        /// example, 86400 is one day after the epoch.
        /// </summary>
        private DateTime UnixTimeStampToDateTime(double unixTimeStamp)
        {
            System.DateTime dateTime = new System.DateTime(1970, 1, 1, 0, 0, 0, 0, System.DateTimeKind.Utc);
            dateTime = dateTime.AddSeconds(unixTimeStamp).ToLocalTime();
            return dateTime;
        }

        /// <summary>
        /// Builds the document from whichever partner and object are currently selected in WHPro.
        /// Only orders are supported; any other type throws ArgumentOutOfRangeException.
        /// </summary>
        private WarehouseProOperation InitializeWHOperation(MIOperation documentType)
        {
            WarehouseProOperation warehouseProOperation;
            switch (documentType)
            {
                case MIOperation.Order:
                    OrderOperation orderOperation = new OrderOperation(GlobalData.WHPro);
                    orderOperation.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);
                    warehouseProOperation = orderOperation;
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }

            return warehouseProOperation;
        }

        /// <summary>
        /// Reloads the objects and selects the one named objectName. Any nonzero QuickFind result
        /// falls back to object 1.
        /// </summary>
        private void SetObject(string objectName)
        {
            GlobalData.WHPro.objects.Load();
            if (GlobalData.WHPro.objects.QuickFind(objectName) == 0)
                return;
            GlobalData.WHPro.objects.Find(1L);
        }

        /// <summary>
        /// Selects the partner with the given ID. Any nonzero Find result falls back to partner 1.
        /// </summary>
        private void SetPartner(long partnerID)
        {
            if (GlobalData.WHPro.partners.Find(partnerID) == 0)
                return;
            GlobalData.WHPro.partners.Find(1L);
        }
    }
}
