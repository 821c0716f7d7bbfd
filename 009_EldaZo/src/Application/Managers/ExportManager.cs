/*
 * Exports sales from the local database to a remote service in a fixed chain of steps.
 * ProcessExport first sets the date window (Prepare) and builds SQL price expressions. It then
 * runs the payment-type, category and per-receipt-line exports for that window, and only when all
 * three succeed does it record the window end and move on to the quarterly export. Each step runs
 * a parameterized query, maps the rows to DTOs and hands them to DoSend, which posts JSON in
 * batches and expects Created. The steps share the sql, dtResult and price-expression fields, so
 * the price expressions must be set before any query text is built.
 */
using EldaZo.Application.Client;
using EldaZo.Application.Models;
using TelbebexUtilityCenter;
using Newtonsoft.Json;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Managers.Wrappers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace EldaZo.Application.Managers
{
    internal class ExportManager
    {
        private readonly DeviceServer _deviceServer;
        private readonly IServerLogManager _serverLogManager;
        private readonly ITranslateManager _translateManager;
        /// <summary>
        /// Built once in the constructor from the device server's option strings, address, password
        /// and the country, and every export step posts through this same instance.
        /// </summary>
        private readonly Client.MARSClient _client;
        private readonly string _country;
        /// <summary>
        /// Scratch state shared by the export steps: each step overwrites sql and dtResult, so
        /// after a run only the last step's query text and rows remain.
        /// </summary>
        private DataTable dtResult;
        /// <summary>
        /// SQL fragments assigned in ProcessExport and spliced into query text; they are null until
        /// ProcessExport has run.
        /// </summary>
        private string m_PriceOut;
        private string m_PriceOutNoDiscount;
        private string m_DiscountValue;
        private string sql;

        public ExportManager(DeviceServer deviceServer, IServerLogManager serverLogManager, ITranslateManager translateManager, string country)
        {
            _deviceServer = deviceServer;
            _serverLogManager = serverLogManager;
            _translateManager = translateManager;
            _country = country;
            // The client is created here, so the device server must already hold its connection
            // settings when the manager is constructed.
            _client = new MARSClient(_deviceServer.StringOption1, _deviceServer.StringOption2, _country, false, _deviceServer.HTTPAddress, _deviceServer.UserPassword);
        }

        /// <summary>
        /// Holds the most recent reply seen by DoSend and is replaced on every post and retry.
        /// </summary>
        private Client.Response m_ClientResponse = new Client.Response();
        /// <summary>
        /// Null properties are left out of the posted JSON, and unknown members are ignored if JSON
        /// is read back with these settings.
        /// </summary>
        private JsonSerializerSettings JSONSettings { get; set; } = new JsonSerializerSettings()
        {
            NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore,
            MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore
        };
        /// <summary>
        /// Runs the whole export once. Later steps depend on earlier ones through &amp;&amp;
        /// short-circuiting, so a failure in any step stops everything after it.
        /// </summary>
        internal void ProcessExport()
        {
            Prepare();

            _serverLogManager.WriteMessageWithColor(MessageType.Information, $"Export period: {_deviceServer.StartDate:yyyy-MM-dd} -> {_deviceServer.EndDate:yyyy-MM-dd}");

            // When the VATPrice flag is set, PriceOut is used as it stands. Otherwise VatOut is
            // added, so every sum below uses the same price basis.
            if (GlobalData.WHPro.config.VATPrice)
            {
                m_PriceOut = "o.PriceOut";
            }
            else
            {
                m_PriceOut = "(o.PriceOut + o.VatOut)";
            }
            // Recovers the price before discount. For example, price 80 with Discount 20 gives 80
            // / (1 - 0.2) = 100. Discount 100 is mapped to 0 so the division by zero never runs.
            m_PriceOutNoDiscount = "CASE o.Discount WHEN 100 THEN 0 ELSE " + m_PriceOut + " / (1 - (o.Discount / 100.0)) END";
            // Discount amount per unit, as the pre-discount price minus the price. With the same
            // numbers: 100 - 80 = 20. A full 100 discount yields 0 - price, which is negative.
            m_DiscountValue = "(CASE o.Discount WHEN 100 THEN 0 ELSE (" + m_PriceOut + ") / (1 - (o.Discount / 100.0)) END - (" + m_PriceOut + "))";

            if (ExportSalesByPaymentTypes() //Агрегирани по платежен документ на ден
                && ExportSalesByGroups() //Агрегирани по групи на ден
                && ExportSalesByDates() //Каса бонове
                )
            {
                // The end date is saved only after all three daily exports succeed. A failed run
                // therefore leaves the stored date unchanged, and the next run starts from the
                // same day.
                if (_deviceServer.AlternativeUnload)
                {
                    int rowAffected = GlobalData.WHPro.dbApp.ExecuteNonQuery($"UPDATE Configuration SET Value = '{_deviceServer.EndDate:yyyy-MM-dd}' WHERE [Key] = 'UCValroliaLastDate' AND UserID = -1");
                    // An update that matched no row means the key does not exist yet, so it is
                    // inserted instead.
                    if (rowAffected == 0)
                    {
                        GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO Configuration ([Key],[Value],[UserID]) VALUES ('UCValroliaLastDate', '{_deviceServer.EndDate:yyyy-MM-dd}', -1)");
                    }
                }
                // The quarterly export runs after the daily window has been stored, so its failure
                // does not roll back the saved date.
                if (ExportSalesForQuarter() //Агрегирани за тримесечие
                    && ExportArticles()) //Stoки
                {
                    _serverLogManager.WindowsNotificationWithColorLog(MessageType.Success, _translateManager.GetTranslate("strSuccessfulExport"));
                }
            }
        }

        /// <summary>
        /// Only in AlternativeUnload mode, this replaces the window with the day after the stored
        /// last date up to today. Otherwise the StartDate and EndDate already on the device server
        /// are used as they are.
        /// </summary>
        private void Prepare()
        {
            if (_deviceServer.AlternativeUnload)
            {
                string sLastDate = (string)GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT Value FROM Configuration WHERE [Key] = 'UCValroliaLastDate' AND UserID = -1");

                // With no stored date, only today is exported.
                if (string.IsNullOrEmpty(sLastDate))
                {
                    _deviceServer.StartDate = DateTime.Now.Date;
                }
                else
                {
                    // The return value is not checked. If the text does not parse, dtLastDate
                    // stays DateTime.MinValue and the start becomes the day after it.
                    DateTime.TryParseExact(sLastDate, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime dtLastDate);

                    _deviceServer.StartDate = dtLastDate.AddDays(1.0).Date;
                }

                // Time is dropped here. Each query then extends the end to the last second of that
                // day.
                _deviceServer.EndDate = DateTime.Now.Date;
            }
        }

        /// <summary>
        /// Turns the configured comma list into a SQL fragment that starts with a comma, for
        /// appending after a literal 0 inside IN (...). For example, " 5, x,7" gives ",5,7", which
        /// forms IN (0,5,7). Tokens that are not integers are dropped, and a null or empty setting
        /// gives "" and so IN (0). Re-formatting the parsed ints means only digits and commas reach
        /// the query.
        /// </summary>
        private string GetGoodsGroupsIDList()
        {
            StringBuilder sb = new StringBuilder();
            foreach (string id in (_deviceServer.GoodsGroupsIDList ?? string.Empty).Split(','))
            {
                if (int.TryParse(id.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int groupId))
                {
                    sb.Append(',').Append(groupId.ToString(CultureInfo.InvariantCulture));
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Sums payment quantities per Acct for OperType 2 and Mode 1 within the window, with the
        /// latest payment time as the sale date, and posts one DTO per Acct.
        /// </summary>
        private bool ExportSalesByPaymentTypes()
        {
            _serverLogManager.WriteMessageWithColor(MessageType.Information, _translateManager.GetTranslate("strExportSalesByPaymentTypes"));

            sql = $@"SELECT 
                        p.Acct AS [PaymentID],
                        SUM(p.Qtty) AS [PaymentValue],
                        MAX(p.UserRealTime) AS [SaleDate]
                    FROM Payments p
                    WHERE 1=1
	                    AND p.Opertype IN (2)
						AND p.UserRealTime >= ?
						AND p.UserRealTime <= ?
						AND p.Mode = 1
					GROUP BY p.Acct
                    ORDER BY MAX(p.UserRealTime) ASC";

            try
            {
                // The end bound is EndDate plus one day minus one second, which is 23:59:59 on the
                // end day, so the <= filter includes that whole day.
                _serverLogManager.WriteMessageWithColor(MessageType.Information, $"Period: {_deviceServer.StartDate:yyyy-MM-dd HH:mm:ss} - {_deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0):yyyy-MM-dd HH:mm:ss}");
                _serverLogManager.WriteHtmlArea(MessageType.Information, sql);
                // Parameters bind by position to the two ? markers, in order: start, then end.
                dtResult = GlobalData.WHPro.dbApp.ExecuteDataset(sql, _deviceServer.StartDate, _deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0)).Tables[0].Copy();
                dtResult.TableName = "sales";
                List<AggregatedPaymentTypeSaleEventDTO> dtoList = new List<AggregatedPaymentTypeSaleEventDTO>();
                foreach (DataRow dtRow in dtResult.Rows)
                {
                    // The direct casts require non-null values. A DBNull throws, the catch below
                    // logs it, and the step returns false.
                    dtoList.Add(new AggregatedPaymentTypeSaleEventDTO()
                    {
                        paymentId = dtRow["PaymentID"].ToString(),
                        paymentValueGsp = (double)dtRow["PaymentValue"],
                        saleDate = ((DateTime)dtRow["SaleDate"]).ToString("dd-MM-yyyy")
                    });
                }

                // The client's post method is passed as a delegate, so batching, retry and status
                // checks stay in DoSend.
                return DoSend(dtoList, 500, HttpStatusCode.Created, _client.PostAggregatedPayment);
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteException(ex);
                return false;
            }
        }

        /// <summary>
        /// Sends sales totals per goods group and calendar day, limited to the configured group
        /// IDs.
        /// </summary>
        private bool ExportSalesByGroups()
        {
            _serverLogManager.WriteMessageWithColor(MessageType.Information, _translateManager.GetTranslate("strExportSalesByGroups"));

            // Grouping by year, month and day of UserRealTime gives one row per group per day. MAX
            // then picks that day's last sale time for the date. Groups are matched on ABS of
            // their IDs.
            sql = $@"SELECT
                        gg.ID AS [CategoryID],
                        gg.Code AS [CategoryCode],
                        gg.Name AS [CategoryName],
                        SUM(o.Qtty*{m_PriceOut}) AS [CategoryValue],
                        MAX(o.UserRealTime) AS [SaleDate]
                    FROM ((Operations o LEFT JOIN
							Goods g ON g.ID = o.GoodID) LEFT JOIN
							GoodsGroups gg ON ABS(gg.ID) = ABS(g.GroupID))
                    WHERE 1=1
                        AND gg.ID IN (0{GetGoodsGroupsIDList()})
	                    AND o.Opertype IN (2)
						AND o.UserRealTime >= ?
						AND o.UserRealTime <= ?
                    GROUP BY gg.ID, gg.Code, gg.Name, YEAR(o.UserRealTime), MONTH(o.UserRealTime), DAY(o.UserRealTime)
                    ORDER BY LEN(gg.Code) ASC, gg.Code ASC, MAX(o.UserRealTime) ASC";

            try
            {
                _serverLogManager.WriteMessageWithColor(MessageType.Information, $"Period: {_deviceServer.StartDate:yyyy-MM-dd HH:mm:ss} - {_deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0):yyyy-MM-dd HH:mm:ss}");
                _serverLogManager.WriteHtmlArea(MessageType.Information, sql);
                dtResult = GlobalData.WHPro.dbApp.ExecuteDataset(sql, _deviceServer.StartDate, _deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0)).Tables[0].Copy();
                dtResult.TableName = "sales";
                List<AggregatedCategorySaleEventDTO> dtoList = new List<AggregatedCategorySaleEventDTO>();
                foreach (DataRow dtRow in dtResult.Rows)
                {
                    dtoList.Add(new AggregatedCategorySaleEventDTO()
                    {
                        categoryId = dtRow["CategoryID"].ToString(),
                        categoryCode = dtRow["CategoryCode"].ToString(),
                        categoryName = dtRow["CategoryName"].ToString(),
                        categoryValue = (double)dtRow["CategoryValue"],
                        saleDate = ((DateTime)dtRow["SaleDate"]).ToString("dd-MM-yyyy")
                    });
                }

                return DoSend(dtoList, 500, HttpStatusCode.Created, _client.PostAggregatedCategorySale);
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteException(ex);
                return false;
            }
        }

        /// <summary>
        /// Sends one row per good per receipt (Acct) with the summed quantity, each carrying totals
        /// for the whole receipt.
        /// </summary>
        private bool ExportSalesByDates()
        {
            _serverLogManager.WriteMessageWithColor(MessageType.Information, _translateManager.GetTranslate("strExportSalesByDates"));

            // Subquery o2 totals each receipt over all its lines in the configured groups, with no
            // date or quantity filter. The outer query keeps only lines with Qtty > 0 inside the
            // window.
            sql = $@"SELECT
                        g.ID AS [GoodID],
						g.Name AS [GoodName],
						g.Measure1 AS [Measure1],
						g.Barcode1 AS [Barcode1],
						g.Barcode2 AS [Barcode2],
						g.Barcode3 AS [Barcode3],
                        gg.ID AS [CategoryID],
                        gg.Code AS [CategoryCode],
                        gg.Name AS [CategoryName],
						vg.VATValue AS [VatPercentage],
						o.Acct AS [ReceiptId],
						o2.GrossReceiptValue AS [GrossReceiptValue],
						o2.GrossDiscountValue AS [GrossDiscountValue],
                        SUM(o.Qtty) AS [Qtty],
                        MAX(o.UserRealTime) AS [SaleDate]
                    FROM (((Operations o LEFT JOIN
							Goods g ON g.ID = o.GoodID) LEFT JOIN
							GoodsGroups gg ON ABS(gg.ID) = ABS(g.GroupID)) LEFT JOIN
							VatGroups vg ON vg.ID = g.TaxGroup) LEFT JOIN (
								SELECT
									SUM(o.Qtty * {m_PriceOut}) AS [GrossReceiptValue],
									SUM(o.Qtty*(CASE o.Discount WHEN 100 THEN 0 ELSE ({m_PriceOut}) / (1 - (o.Discount / 100.0)) END - ({m_PriceOut}))) AS [GrossDiscountValue],
									Acct, OperType
								FROM (operations o LEFT JOIN
									Goods g ON g.ID = GoodID) LEFT JOIN
									GoodsGroups gg ON ABS(gg.ID) = ABS(g.GroupID)
								WHERE 1=1
									AND gg.ID IN (0{GetGoodsGroupsIDList()})
								GROUP BY Acct, Opertype
							) o2 ON (o.OperType = o2.Opertype AND o2.Acct = o.Acct)
                    WHERE 1=1
                        AND gg.ID IN (0{GetGoodsGroupsIDList()})
	                    AND o.Opertype IN (2)
						AND o.UserRealTime >= ?
						AND o.UserRealTime <= ?
						AND o.Qtty > 0
					GROUP BY g.ID, g.Name, g.Measure1, g.Barcode1, g.Barcode2, g.Barcode3, gg.ID, gg.Code, gg.Name, vg.VATValue, o.Acct, o2.GrossDiscountValue, o2.GrossReceiptValue
                    ORDER BY MAX(o.UserRealTime) ASC";

            try
            {
                string period = $"Period: {_deviceServer.StartDate:yyyy-MM-dd HH:mm:ss} - {_deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0):yyyy-MM-dd HH:mm:ss}";
                _serverLogManager.WriteMessageWithColor(MessageType.Information, period);
                _serverLogManager.WriteHtmlArea(MessageType.Information, sql);
                dtResult = GlobalData.WHPro.dbApp.ExecuteDataset(sql, _deviceServer.StartDate, _deviceServer.EndDate.AddDays(1.0).AddSeconds(-1.0)).Tables[0].Copy();
                dtResult.TableName = "sales";
                List<SaleEventDTO> dtoList = new List<SaleEventDTO>();
                foreach (DataRow dtRow in dtResult.Rows)
                {
                    // GrossReceiptValue and GrossDiscountValue come from o2, so every line of one
                    // receipt carries the same receipt totals.
                    dtoList.Add(new SaleEventDTO()
                    {
                        receiptId = dtRow["ReceiptId"].ToString(),
                        sourceProductId = dtRow["GoodID"].ToString(),
                        articleDescription = dtRow["GoodName"].ToString(),
                        unitOfMeasure = dtRow["Measure1"].ToString(),
                        ean = GetBarcodeValue(dtRow["Barcode1"].ToString(), dtRow["Barcode2"].ToString(), dtRow["Barcode3"].ToString()),
                        categoryId = dtRow["CategoryID"].ToString(),
                        categoryName = dtRow["CategoryName"].ToString(),
                        saleTime = ((DateTime)dtRow["SaleDate"]).ToString("HH:mm:ss"),
                        vatPercentage = (double)dtRow["VatPercentage"],
                        quantity = (double)dtRow["Qtty"],
                        receiptValue = (double)dtRow["GrossReceiptValue"],
                        totalDiscountValue = (double)dtRow["GrossDiscountValue"],
                        saleDate = ((DateTime)dtRow["SaleDate"]).ToString("dd-MM-yyyy")
                    });
                }

                return DoSend(dtoList, 500, HttpStatusCode.Created, _client.PostSaleEvent);
            }
            catch (Exception ex)
            {
                _serverLogManager.WriteException(ex);
                return false;
            }
        }

        /// <summary>
        /// Sends per-good totals for a whole calendar quarter. The stored key UCValroliaLastQuarter
        /// holds four year digits followed by one quarter digit, and it limits the export to at
        /// most once per quarter.
        /// </summary>
        private bool ExportSalesForQuarter()
        {
            _serverLogManager.WriteMessageWithColor(MessageType.Information, _translateManager.GetTranslate("strExportSalesByQuarter"));
            int Y = DateTime.Today.Year;
            // Maps month to quarter: month 5 gives (5 + 2) / 3 = 2. curQ starts as the previous
            // quarter.
            int curY = Y, Q = (DateTime.Today.Month + 2) / 3;
            int curQ = Q - 1;
            DateTime startDate, endDate;
            string configurationValue = (string)GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT Value FROM Configuration WHERE [Key] = 'UCValroliaLastQuarter' AND UserID = -1");

            // First run with nothing stored: export the quarter before the current one.
            if (string.IsNullOrEmpty(configurationValue))
            {
                // In quarter 1 the previous quarter is quarter 4 of the prior year.
                if (curQ <= 0)
                {
                    curQ = 4;
                    curY = Y - 1;
                }

                // For quarter 4, start month is (4 - 1) * 3 + 1 = 10. The end is three months
                // later minus one day, which is the quarter's last day.
                startDate = new DateTime(curY, (curQ - 1) * 3 + 1, 1);
                endDate = startDate.AddMonths(3).AddDays(-1.0);
            }
            else
            {
                // Character 4 of the stored text is the quarter digit, and characters 0 to 3 are
                // the year.
                curQ = int.Parse(configurationValue.Substring(4, 1));

                // If the stored year and quarter equal today's, this step is counted as done and
                // returns true without sending.
                if (Q == curQ && Y == int.Parse(configurationValue.Substring(0, 4)))
                {
                    _serverLogManager.WriteMessageWithColor(MessageType.Warning, _translateManager.GetTranslate("strExportSalesByQuarterSkipped"));
                    return true;
                }

                // Otherwise the quarter named by the stored value is exported.
                startDate = new DateTime(int.Parse(configurationValue.Substring(0, 4)), (curQ - 1) * 3 + 1, 1);
                endDate = startDate.AddMonths(3).AddDays(-1.0);
            }

            // Sums value, discount and quantity per good over the quarter. The discount uses
            // m_DiscountValue from ProcessExport.
            sql = $@"SELECT
                        g.ID AS [GoodID],
						g.Name AS [GoodName],
						g.Measure1 AS [Measure1],
						g.Barcode1 AS [Barcode1],
						g.Barcode2 AS [Barcode2],
						g.Barcode3 AS [Barcode3],
                        gg.ID AS [CategoryID],
                        gg.Code AS [CategoryCode],
                        gg.Name AS [CategoryName],
                        SUM(o.Qtty*{m_PriceOut}) AS [RowSum],
						SUM(o.Qtty*{m_DiscountValue}) AS [DiscountedSum],
                        SUM(o.Qtty) AS [Qtty]
                    FROM (((Operations o LEFT JOIN
							Goods g ON g.ID = o.GoodID) LEFT JOIN
							GoodsGroups gg ON ABS(gg.ID) = ABS(g.GroupID)) LEFT JOIN
							VatGroups vg ON vg.ID = g.TaxGroup)
                    WHERE 1=1
                        AND gg.ID IN (0{GetGoodsGroupsIDList()})
	                    AND o.Opertype IN (2)
						AND o.UserRealTime >= ?
						AND o.UserRealTime <= ?
						AND o.Qtty > 0
					GROUP BY g.ID, g.Name, g.Measure1, g.Barcode1, g.Barcode2, g.Barcode3, gg.ID, gg.Code, gg.Name
                    ORDER BY MAX(o.UserRealTime) ASC";

            try
            {
                string period = $"Period: {startDate:yyyy-MM-dd HH:mm:ss} - {endDate.AddDays(1.0).AddSeconds(-1.0):yyyy-MM-dd HH:mm:ss}";
                _serverLogManager.WriteMessageWithColor(MessageType.Information, period);
                _serverLogManager.WriteHtmlArea(MessageType.Information, sql);
                // As in the daily steps, the end is pushed to the last second of endDate.
                dtResult = GlobalData.WHPro.dbApp.ExecuteDataset(sql, startDate, endDate.AddDays(1.0).AddSeconds(-1.0)).Tables[0].Copy();
                dtResult.TableName = "aggregatedsales";
                List<AggregatedQuartalSaleEventDTO> dtoList = new List<AggregatedQuartalSaleEventDTO>();
                foreach (DataRow dtRow in dtResult.Rows)
                {
                    dtoList.Add(new AggregatedQuartalSaleEventDTO()
                    {
                        sourceProductId = dtRow["GoodID"].ToString(),
                        articleDescription = dtRow["GoodName"].ToString(),
                        ean = GetBarcodeValue(dtRow["Barcode1"].ToString(), dtRow["Barcode2"].ToString(), dtRow["Barcode3"].ToString()),
                        categoryId = dtRow["CategoryID"].ToString(),
                        categoryName = dtRow["CategoryName"].ToString(),
                        startDate = startDate.ToString("dd-MM-yyyy"),
                        endDate = endDate.ToString("dd-MM-yyyy"),
                        totalValue = (double)dtRow["RowSum"],
                        totalDiscountValue = (double)dtRow["DiscountedSum"],
                        totalQuantity = (double)dtRow["Qtty"]
                    });
                }

                if (DoSend(dtoList, 500, HttpStatusCode.Created, _client.PostAggregatedSale))
                {
                    // On success the current year and quarter are stored, not the exported one, so
                    // the skip check above matches until the calendar quarter changes.
                    int rowAffected = GlobalData.WHPro.dbApp.ExecuteNonQuery($"UPDATE Configuration SET Value = '{Y}{Q}' WHERE [Key] = 'UCValroliaLastQuarter' AND UserID = -1");
                    if (rowAffected == 0)
                    {
                        GlobalData.WHPro.dbApp.ExecuteNonQuery($"INSERT INTO Configuration ([Key],[Value],[UserID]) VALUES ('UCValroliaLastQuarter', '{Y}{Q}', -1)");
                    }

                    return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                // Unlike the other steps, this exception goes to Logger rather than the server log
                // manager.
                Logger.RegisterMessage(this, MessageType.Error, ex.ToString());
                return false;
            }
        }

        private bool ExportArticles()
        {
            return true;
        }

        /// <summary>
        /// Serializes and posts dtoList in chunks of step items and requires each reply to have
        /// expectedStatus. It returns false at the first chunk that still fails after any retries.
        /// Chunks posted before that are not undone. An empty list counts as success.
        /// </summary>
        private bool DoSend<T>(List<T> dtoList, int step, HttpStatusCode expectedStatus, Func<string, Client.Response> postAction)
        {
            if (dtoList.Count > 0)
            {
                // Chunk count is the ceiling of Count / step. For example, 1201 items with step
                // 500 gives 3 chunks of 500, 500 and 201. Math.Min trims the last chunk.
                for (int i = 0; i < Math.Ceiling((decimal)dtoList.Count / (decimal)step); i++)
                {
                    List<T> sendList = dtoList.GetRange(i * step, Math.Min(step, dtoList.Count - i * step));
                    if (sendList.Count() > 0)
                    {
                        // The progress message shows how many records are covered so far out of
                        // the total, such as 1000 of 1201 after the second chunk.
                        _serverLogManager.WindowsNotificationWithColorLog(MessageType.Information, string.Format(_translateManager.GetTranslate("strRecords"), Math.Min(((i * step) + sendList.Count()), dtoList.Count()), dtoList.Count()));

                        string body = JsonConvert.SerializeObject(sendList, Formatting.None, JSONSettings);

                        m_ClientResponse = postAction(body);
                        // Any unexpected status logs the request body and reply before any retry.
                        if (m_ClientResponse.StatusCode != expectedStatus)
                        {
                            LogReq(body);
                            LogRes(m_ClientResponse);

                            // Only GatewayTimeout is retried, at most twice, and each retry
                            // reposts the same body. Any other status skips straight to the final
                            // check.
                            if (m_ClientResponse.StatusCode == HttpStatusCode.GatewayTimeout)
                            {
                                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Warning, "First retry");
                                m_ClientResponse = postAction(body);
                            }

                            if (m_ClientResponse.StatusCode == HttpStatusCode.GatewayTimeout)
                            {
                                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Warning, "Second retry");
                                m_ClientResponse = postAction(body);
                            }

                            // The last reply decides the result. A retry that returns a different
                            // unexpected status still fails.
                            if (m_ClientResponse.StatusCode != expectedStatus)
                            {
                                _serverLogManager.WindowsNotificationWithColorLog(MessageType.Error, _translateManager.GetTranslate("strErrorDuringExport"));
                                return false;
                            }
                        }
                    }
                }
            }
            else
            {
                // Nothing to send is reported as success, so the chain in ProcessExport continues.
                _serverLogManager.WriteMessageWithColor(MessageType.Success, _translateManager.GetTranslate("strNoDataToExport"));
            }
            return true;
        }

        /// <summary>
        /// Picks one barcode by priority: Barcode1, then Barcode2, then the comma-separated entries
        /// of Barcode3. For example, "", " 123 ", "456,789" gives "123", and "", "", "456,789"
        /// gives "456". It returns "" when none is left.
        /// </summary>
        private string GetBarcodeValue(string barcode1, string barcode2, string barcode3)
        {
            List<string> barcodes = new List<string>() { barcode1.Trim(), barcode2.Trim() };
            barcodes.AddRange(barcode3.Split(','));
            barcodes.RemoveAll(b => string.IsNullOrEmpty(b));
            return (barcodes.FirstOrDefault()?.ToString().Trim() ?? string.Empty);
        }

        private List<string> GetBarcodeValues(string barcode1, string barcode2, string barcode3)
        {
            List<string> barcodes = new List<string>() { barcode1.Trim(), barcode2.Trim() };
            barcodes.AddRange(barcode3.Split(','));
            barcodes.RemoveAll(b => string.IsNullOrEmpty(b.Trim()));
            // Remove the first entry since it is the main barcode
            if (barcodes.Count > 0)
            {
                barcodes.RemoveAt(0);
            }

            return barcodes;
        }

        /// <summary>
        /// Writes the reply's URL, method, status and body to the log. The properties must be
        /// non-null, since each one is dereferenced.
        /// </summary>
        private void LogRes(Client.Response clientResponse, MessageType messageType = MessageType.Information)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("URL: " + clientResponse.URL.ToString());
            sb.AppendLine("Method: " + clientResponse.Method.ToString());
            sb.AppendLine("StatusCode: " + clientResponse.StatusCode.ToString());
            sb.AppendLine("StatusDescription: " + clientResponse.StatusDescription.ToString());
            sb.AppendLine("RawResponse: " + Regex.Unescape(clientResponse.RawResponse.ToString()));
            sb.AppendLine();
            _serverLogManager.WriteHtmlArea(messageType, sb.ToString());
        }
        /// <summary>
        /// Logs the exact JSON that was posted, so a failed chunk can be inspected next to its
        /// reply.
        /// </summary>
        private void LogReq(string body, MessageType messageType = MessageType.Information)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Request body: " + body);
            sb.AppendLine();
            _serverLogManager.WriteHtmlArea(messageType, sb.ToString());
        }
    }
}
