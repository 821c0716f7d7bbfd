/*
 * Pulls four remote feeds (balance updates, SNT, ESF and UForm documents) into local SQL tables,
 * then builds and filters the sale, delivery, invoice and SNT lists the view shows. Each
 * Create…Table method first creates its table if it is absent and then calls the matching
 * Load…Updates method. That loader resumes from the newest stored row, pages through the service,
 * inserts only unseen rows and finally sets a completion flag. The list loaders fill source lists,
 * and the Refilter methods copy matching entries into bound ObservableCollections on the
 * dispatcher thread. One shared cancellation token is checked throughout to stop loops early.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Threading;
using InvoiceKazakhstan.ENUMs;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.InvoiceService;
using InvoiceKazakhstan.Models.WhProDB.InvoiceKZ;
using InvoiceKazakhstan.SntWebService;
using InvoiceKazakhstan.UFormWebService;
using InvoiceKazakhstan.VstoreBalanceWebService;
using TelbebexUtilityCenter;


namespace InvoiceKazakhstan.Models.ViewModels
{
    public partial class InvoiceKZManagerViewModel:INotifyPropertyChanged
    {
        /// <summary>
        /// Reads every InvoiceKZMeasureUnits row sorted by NameRu and registers each unit's Code
        /// against its NameRu in the session-wide measureCodes collection, so later code lookups
        /// resolve to a name.
        /// </summary>
        private void InitMeasureCodes()
        {
            foreach (DataRow row in GlobalData.WHPro.dbApp.ExecuteDataset(
                "Direct Select * From InvoiceKZMeasureUnits Order by NameRu", new object[0]).Tables[0].Rows)
            {
                InvoiceKZMeasureUnitsRow measureCode = new InvoiceKZMeasureUnitsRow(row);
                SessionDataManagerFacade.measureCodes.Add(measureCode.Code, measureCode.NameRu);
            }
        }

        /// <summary>
        /// The table must exist before LoadBalanceUpdates inserts into it, so the statement runs
        /// first. The IF NOT EXISTS check against sysobjects (xtype 'U', a user table) makes
        /// repeated calls create nothing new.
        /// </summary>
        private void CreateBalanceUpdatesTable()
        {
            string strCmd = @"Direct
						IF NOT EXISTS(SELECT* FROM sysobjects WHERE name= 'InvoiceKZBalanceUpdates' and xtype = 'U')
						CREATE TABLE InvoiceKZBalanceUpdates(
						[ID] [bigint] IDENTITY(1,1) PRIMARY KEY,
						[BalanceID] [bigint] NOT NULL,
						[ProductID] [bigint] NOT NULL,
						[TaxpayerStoreID] [bigint] NOT NULL,
						[Name] [nchar](2000) NOT NULL,	
						[ProductNameInImportDoc] [nchar](255) NULL,
						[UpdateDate] [datetime] NOT NULL,
						[UnitPrice] [float] NOT NULL,
						[MovementDoc] [nchar](255) NULL,								
						[Tin] [nchar](255) NOT NULL,
						[Direction] [nchar](255) NOT NULL)";

            GlobalData.WHPro.dbApp.ExecuteNonQuery(strCmd);
            LoadBalanceUpdates();
        }

        /// <summary>
        /// Runs two passes of the same shape, INCOME first and then OUTCOME. Each pass takes its
        /// cursor (UpdateDate, BalanceId) from the newest stored row for that direction and asks
        /// for up to 100 updates after it. It stores the unseen ones, moves the cursor to the last
        /// processed update and repeats. A pass stops on the last block, an empty batch, a failed
        /// call or cancellation.
        /// </summary>
        private void LoadBalanceUpdates()
        {
            // This outer catch is empty, so any exception outside the per-update handlers ends
            // both passes without a log entry and leaves BalanceUpdatesTable_UpdateComplete unset.
            try
            {
                BalanceQueryUpdatesResponse queryResponse = new BalanceQueryUpdatesResponse();
                InvoiceKZBalanceUpdatesRow balanceUpdatesRow = InvoiceKZBalanceUpdatesRow.GetLastUpdateRow("INCOME");

                DateTime lastUpdateDate = balanceUpdatesRow.UpdateDate;
                long lastBalanceId = balanceUpdatesRow.BalanceId;
                bool going = true;
                while (going)
                {
                    // QueryUpdates reports failure by returning false, which ends the pass; on
                    // success the batch arrives through the out parameter.
                    if (VstoreBalanceWebServiceOperationFacade.QueryUpdates(out queryResponse, lastBalanceId, 100, lastUpdateDate,
                        BalanceUpdatesDirection.INCOME))
                    {
                        if (queryResponse.updates.Length > 0)
                        {
                            foreach (BalanceUpdate balance in queryResponse.updates)
                            {
                                // This break only leaves the foreach; the check after the batch
                                // also sees the cancellation and stops the while loop.
                                if (token.IsCancellationRequested)
                                    break;
                                try
                                {
                                    {
                                        // Doubles single quotes for use inside an SQL string
                                        // literal, so "it's" becomes "it''s"; a null or empty name
                                        // is kept as it is.
                                        string productNameInImportDoc = string.IsNullOrEmpty(balance.productNameInImportDoc) ? balance.productNameInImportDoc : balance.productNameInImportDoc.Replace("'", "''");

                                        // The duplicate check keys on update date, balance id,
                                        // direction, tin and movement document. Only unseen
                                        // updates are inserted, so a page that overlaps rows
                                        // already stored adds nothing twice.
                                        if (!InvoiceKZBalanceUpdatesRow.HasBalanceUpdatesRow(balance.updateDate, balance.balanceId, "INCOME", balance.tin, balance.movementDoc))
                                        {

                                            // Strips every "(CANCEL)" marker and trims the result,
                                            // so "(CANCEL) DOC-7" is stored as "DOC-7"; a null or
                                            // empty value is stored as an empty string.
                                            string movementDoc = string.IsNullOrEmpty(balance.movementDoc) ? "" : balance.movementDoc.Replace("(CANCEL)", "").Trim();


                                            // A default DateTime (DateTime.MinValue) is replaced
                                            // with a fixed fallback date before storing. The
                                            // cursor below then advances to that replaced date.
                                            if (balance.updateDate == new DateTime())
                                                balance.updateDate = new DateTime(2018, 11, 4);
                                          

                                            // The leading 0 is the row ID, and the table's ID
                                            // column is an IDENTITY column; the direction is
                                            // stored as the enum's name.
                                            InvoiceKZBalanceUpdatesRow.InsertBalanceUpdatesRow(new InvoiceKZBalanceUpdatesRow(0, balance.balanceId, balance.productId, balance.taxpayerStoreId, balance.name, productNameInImportDoc, balance.updateDate, balance.unitPrice, movementDoc, balance.tin, BalanceUpdatesDirection.INCOME.ToString()));
                                        }
                                    }

                                    // The cursor advances after every update handled without an
                                    // exception, including ones skipped as duplicates. An update
                                    // that throws leaves the cursor on the previous one.
                                    lastUpdateDate = balance.updateDate;
                                    lastBalanceId = balance.balanceId;
                                }
                                catch (Exception ex)
                                {
                                    // A failing update is only logged, and the loop goes on with
                                    // the next one in the batch.
                                    SessionDataManagerFacade.WriteLog(ex.Message);
                                }
                            }
                            // Fetching continues only while the service reports more blocks and
                            // cancellation has not been requested.
                            going = queryResponse.lastBlock == false && !token.IsCancellationRequested;
                        }
                        else
                            going = false;

                    }
                    else
                        going = false;

                }

                // The OUTCOME pass repeats the INCOME steps with its own cursor, taken from the
                // newest OUTCOME row; its log messages carry a "LoadBalanceUpdates: " prefix.
                InvoiceKZBalanceUpdatesRow lastUpdateRow = InvoiceKZBalanceUpdatesRow.GetLastUpdateRow("OUTCOME");

                lastUpdateDate = lastUpdateRow.UpdateDate;
                lastBalanceId = lastUpdateRow.BalanceId;
                going = true;
                while (going)
                {
                    if (VstoreBalanceWebServiceOperationFacade.QueryUpdates(out queryResponse, lastBalanceId, 100, lastUpdateDate,
                        BalanceUpdatesDirection.OUTCOME))
                    {
                        if (queryResponse.updates.Length > 0)
                        {
                            foreach (BalanceUpdate balance in queryResponse.updates)
                            {
                                if (token.IsCancellationRequested)
                                    break;

                                try
                                {
                                    {
                                        string productNameInImportDoc = string.IsNullOrEmpty(balance.productNameInImportDoc) ? balance.productNameInImportDoc : balance.productNameInImportDoc.Replace("'", "''");

                                        if (!InvoiceKZBalanceUpdatesRow.HasBalanceUpdatesRow(balance.updateDate,
                                            balance.balanceId, "OUTCOME", balance.tin, balance.movementDoc))
                                        {
                                            if (balance.updateDate == new DateTime())
                                                balance.updateDate = new DateTime(2018, 11, 4);
                                          

                                            string movementDoc = string.IsNullOrEmpty(balance.movementDoc) ? "" : balance.movementDoc.Replace("(CANCEL)", "").Trim();

                                            InvoiceKZBalanceUpdatesRow.InsertBalanceUpdatesRow(new InvoiceKZBalanceUpdatesRow(0, balance.balanceId, balance.productId, balance.taxpayerStoreId, balance.name, productNameInImportDoc, balance.updateDate, balance.unitPrice, movementDoc, balance.tin, BalanceUpdatesDirection.OUTCOME.ToString()));
                                        }
                                    }

                                    lastUpdateDate = balance.updateDate;
                                    lastBalanceId = balance.balanceId;
                                }
                                catch (Exception ex)
                                {
                                    SessionDataManagerFacade.WriteLog("LoadBalanceUpdates: " + ex.Message);
                                }
                            }
                            going = queryResponse.lastBlock == false && !token.IsCancellationRequested;
                        }
                        else
                            going = false;
                    }
                    else
                        going = false;
                }

                // Reached only when both passes finish without an exception escaping to the outer
                // catch.
                BalanceUpdatesTable_UpdateComplete = true;

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Creates InvoiceKZSntSourceInfo only when no user table of that name exists, then loads
        /// SNT updates into it.
        /// </summary>
        private void CreateSntUpdatesTable()
        {
            string strCmd = @"Direct 
						IF NOT EXISTS(SELECT* FROM sysobjects WHERE name= 'InvoiceKZSntSourceInfo' and xtype = 'U')
						CREATE TABLE [dbo].[InvoiceKZSntSourceInfo](
						[ID] [bigint] IDENTITY(1,1) NOT NULL,
						[SntID] [bigint] NOT NULL,
						[RegisterNum] [nchar](255) NULL,
						[Direction] [nchar](31) NOT NULL,
						[LastUpdateDate] [datetime] NULL,
						[InputDate] [datetime] NULL,								
						[Tin] [nchar](31) NULL)"; 

            GlobalData.WHPro.dbApp.ExecuteNonQuery(strCmd);
            LoadSntUpdates();
        }

        /// <summary>
        /// Runs an OUTBOUND pass and then an INBOUND pass. Each pass builds an SntCriteria from the
        /// newest stored row of its direction, with dateTo fixed at DateTime.Now when the pass
        /// starts and a page limit of 100. After each page it copies lastEventDate and lastSntId
        /// from the response into the criteria, so the next request continues after that page.
        /// </summary>
        private void LoadSntUpdates()
        {
            InvoiceKZSntSourceInfoRow lastUpdateRow = InvoiceKZSntSourceInfoRow.GetLastUpdateRow("OUTBOUND");
            SntQueryUpdatesResponse queryResponse;

            DateTime lastUpdateDate = lastUpdateRow.LastUpdateDate;
            long lastSntId = lastUpdateRow.SntId;
            // The first request sets only dateFrom and lastSntId from the stored row;
            // lastEventDate is filled in from each response.
            SntCriteria criteria = new SntCriteria
            {
                dateFrom = lastUpdateDate,
                dateTo = DateTime.Now,
                direction = SntDirection.OUTBOUND,
                limit = 100,
                lastSntId = lastSntId,
            };

            bool going = true;
            while (going)
            {
                if (SntWebServiceOperationFacade.queryUpdate(out queryResponse, criteria))
                {
                    if (queryResponse.sntInfoList.Length > 0)
                    {
                        // The try covers the whole page. One failing SNT logs the message and
                        // stack trace and ends this direction's pass, so the rest of that page is
                        // not stored.
                        try
                        {
                            foreach (SntInfo sntInfo in queryResponse.sntInfoList)
                            {
                                if (token.IsCancellationRequested)
                                    break;
                                // The Tin stored comes from the current session rather than from
                                // the SNT, and the direction is stored as the literal string of
                                // this pass.
                                InvoiceKZSntSourceInfoRow invoiceKZSntSourceInfoRow = new InvoiceKZSntSourceInfoRow(0, sntInfo.sntId, sntInfo.registrationNumber, sntInfo.lastUpdateDate, sntInfo.inputDate, "OUTBOUND", SessionDataManagerFacade.getSessionTin());
                                // Rows are deduplicated on LastUpdateDate, SntId, Direction and
                                // Tin, so re-reading an overlapping page inserts nothing twice.
                                if (!InvoiceKZSntSourceInfoRow.HasSntSourceInfoRow(invoiceKZSntSourceInfoRow.LastUpdateDate, invoiceKZSntSourceInfoRow.SntId, invoiceKZSntSourceInfoRow.Direction, invoiceKZSntSourceInfoRow.Tin))
                                    InvoiceKZSntSourceInfoRow.InsertSntSourceInfoRow(invoiceKZSntSourceInfoRow);
                            }

                            // The criteria are still advanced after this point, but once going is
                            // false they are not used again.
                            if (queryResponse.lastBlock || token.IsCancellationRequested)
                                going = false;

                            criteria.lastEventDate = queryResponse.lastEventDate;
                            criteria.lastSntId = queryResponse.lastSntId;
                        }
                        catch (Exception ex)
                        {
                            SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                            going = false;
                        }
                    }
                    else
                        going = false;
                }
                else
                    going = false;
            }

            // The INBOUND pass starts from its own newest stored row and a fresh criteria object.
            lastUpdateRow = InvoiceKZSntSourceInfoRow.GetLastUpdateRow("INBOUND");

            lastUpdateDate = lastUpdateRow.LastUpdateDate;
            lastSntId = lastUpdateRow.SntId;
            criteria = new SntCriteria
            {
                dateFrom = lastUpdateDate,
                dateTo = DateTime.Now,
                direction = SntDirection.INBOUND,
                limit = 100,
                lastSntId = lastSntId,
            };

            // The INBOUND pass starts only if cancellation has not been requested. Within a page,
            // cancellation is checked once before the items, and the break there leaves the while
            // loop directly.
            going = !token.IsCancellationRequested;
            while (going)
            {
                if (SntWebServiceOperationFacade.queryUpdate(out queryResponse, criteria))
                {
                    if (queryResponse.sntInfoList.Length > 0)
                    {
                        try
                        {
                            if (token.IsCancellationRequested)
                                break;
                            foreach (SntInfo sntInfo in queryResponse.sntInfoList)
                            {
                                InvoiceKZSntSourceInfoRow invoiceKZSntSourceInfoRow = new InvoiceKZSntSourceInfoRow(0, sntInfo.sntId, sntInfo.registrationNumber, sntInfo.lastUpdateDate, sntInfo.inputDate, "INBOUND", SessionDataManagerFacade.getSessionTin());
                                if (!InvoiceKZSntSourceInfoRow.HasSntSourceInfoRow(invoiceKZSntSourceInfoRow.LastUpdateDate, invoiceKZSntSourceInfoRow.SntId, invoiceKZSntSourceInfoRow.Direction, invoiceKZSntSourceInfoRow.Tin))
                                    InvoiceKZSntSourceInfoRow.InsertSntSourceInfoRow(invoiceKZSntSourceInfoRow);
                            }

                            if (queryResponse.lastBlock || token.IsCancellationRequested)
                                going = false;

                            criteria.lastEventDate = queryResponse.lastEventDate;
                            criteria.lastSntId = queryResponse.lastSntId;
                        }
                        catch (Exception ex)
                        {
                            SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                            going = false;
                        }
                    }
                    else
                        going = false;
                }
                else
                    going = false;
            }

            // Set whenever neither pass throws outside its per-page handler, including passes that
            // ended on a failed call, an empty page, an error or cancellation.
            SntSourceInfoTable_UpdateComplete = true;
        }

        /// <summary>
        /// Creates InvoiceKZEsfSourceInfo only when no user table of that name exists, then loads
        /// ESF updates into it.
        /// </summary>
        private void CreateEsfUpdatesTable()
        {
            string strCmd = @"Direct
						IF NOT EXISTS(SELECT* FROM sysobjects WHERE name= 'InvoiceKZEsfSourceInfo' and xtype = 'U')
						CREATE TABLE [dbo].[InvoiceKZEsfSourceInfo](
						[ID] [bigint] IDENTITY(1,1) NOT NULL,
						[InvoiceID] [bigint] NOT NULL,
						[RegisterNum] [nchar](255) NULL,								
						[LastUpdateDate] [datetime] NULL,
						[InputDate] [datetime] NULL,
						[Direction] [nchar](31) NOT NULL,
						[Tin] [nchar](31) NULL)";
            GlobalData.WHPro.dbApp.ExecuteNonQuery(strCmd);
            LoadEsfUpdates();
        }

        /// <summary>
        /// Mirrors the SNT loader for ESF invoices: an OUTBOUND pass, then an INBOUND pass, with
        /// pages of 1000. The cursor (queryDate, invoiceId) is seeded from the newest stored row of
        /// each direction and then taken from each response's lastEventDate and lastInvoiceId. Each
        /// pass starts only if cancellation has not been requested.
        /// </summary>
        private void LoadEsfUpdates()
        {
            QueryInvoiceUpdateResponse queryResponse = new QueryInvoiceUpdateResponse();
            InvoiceKZEsfSourceInfoRow lastUpdateRow = InvoiceKZEsfSourceInfoRow.GetLastUpdateRow("OUTBOUND");

            DateTime queryDate = lastUpdateRow.LastUpdateDate;
            long invoiceId = lastUpdateRow.InvoiceId;

            bool going = !token.IsCancellationRequested;

            while (going)
            {
                if (InvoiceServiceOperationsFacade.QueryUpdates(out queryResponse, queryDate, invoiceId, InvoiceDirection.OUTBOUND, 1000, true))
                {
                    if (queryResponse.invoiceInfoList.Length > 0)
                    {
                        try
                        {
                            foreach (InvoiceInfo invoiceInfo in queryResponse.invoiceInfoList)
                            {
                                if (token.IsCancellationRequested)
                                    break;
                                // Invoices without a registration number are not stored, but the
                                // cursor still moves past them because it comes from the response.
                                if (!string.IsNullOrEmpty(invoiceInfo.registrationNumber))
                                {
                                    InvoiceKZEsfSourceInfoRow invoiceKZEsfSourceInfoRow = new InvoiceKZEsfSourceInfoRow(0, invoiceInfo.invoiceId, invoiceInfo.registrationNumber, invoiceInfo.lastUpdateDate, invoiceInfo.inputDate, "OUTBOUND", SessionDataManagerFacade.getSessionTin());
                                    // Rows are deduplicated on LastUpdateDate, InvoiceId,
                                    // Direction and Tin, so overlapping pages add no second copy.
                                    if (!InvoiceKZEsfSourceInfoRow.HasEsfSourceInfoRow(invoiceKZEsfSourceInfoRow.LastUpdateDate, invoiceKZEsfSourceInfoRow.InvoiceId, invoiceKZEsfSourceInfoRow.Direction, invoiceKZEsfSourceInfoRow.Tin))
                                        InvoiceKZEsfSourceInfoRow.InsertEsfSourceInfoRow(invoiceKZEsfSourceInfoRow);
                                }
                            }

                            if (queryResponse.lastBlock || token.IsCancellationRequested)
                                going = false;

                            queryDate = queryResponse.lastEventDate;
                            invoiceId = queryResponse.lastInvoiceId;
                        }
                        catch (Exception ex)
                        {
                            SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                            going = false;
                        }
                    }
                    else
                        going = false;
                }
                else
                    going = false;
            }

            // The INBOUND pass reseeds the cursor from the newest stored INBOUND row.
            lastUpdateRow = InvoiceKZEsfSourceInfoRow.GetLastUpdateRow("INBOUND");

            queryDate = lastUpdateRow.LastUpdateDate;
            invoiceId = lastUpdateRow.InvoiceId;

            going = !token.IsCancellationRequested;


            while (going)
            {
                if (InvoiceServiceOperationsFacade.QueryUpdates(out queryResponse, queryDate, invoiceId, InvoiceDirection.INBOUND, 1000, true))
                {
                    if (queryResponse.invoiceInfoList.Length > 0)
                    {
                        try
                        {
                            foreach (InvoiceInfo invoiceInfo in queryResponse.invoiceInfoList)
                            {
                                if (token.IsCancellationRequested)
                                    break;
                                if (!string.IsNullOrEmpty(invoiceInfo.registrationNumber))
                                {
                                    InvoiceKZEsfSourceInfoRow invoiceKZEsfSourceInfoRow = new InvoiceKZEsfSourceInfoRow(0, invoiceInfo.invoiceId, invoiceInfo.registrationNumber, invoiceInfo.lastUpdateDate, invoiceInfo.inputDate, "INBOUND", SessionDataManagerFacade.getSessionTin());
                                    if (!InvoiceKZEsfSourceInfoRow.HasEsfSourceInfoRow(invoiceKZEsfSourceInfoRow.LastUpdateDate, invoiceKZEsfSourceInfoRow.InvoiceId, invoiceKZEsfSourceInfoRow.Direction, invoiceKZEsfSourceInfoRow.Tin))
                                        InvoiceKZEsfSourceInfoRow.InsertEsfSourceInfoRow(invoiceKZEsfSourceInfoRow);
                                }
                            }

                            if (queryResponse.lastBlock || token.IsCancellationRequested)
                                going = false;

                            queryDate = queryResponse.lastEventDate;
                            invoiceId = queryResponse.lastInvoiceId;
                        }
                        catch (Exception ex)
                        {
                            SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                            going = false;
                        }
                    }
                    else
                        going = false;
                }
                else
                    going = false;
            }
            // Set whenever neither pass throws outside its per-page handler, even when a pass
            // ended early.
            EsfSourceInfoTable_UpdateComplete = true;
        }

        /// <summary>
        /// Creates InvoiceKZUFormSourceInfo only when no user table of that name exists; unlike the
        /// other tables, it has no Direction column. Then loads UForm updates into it.
        /// </summary>
        private void CreateUFormUpdatesTable()
        {
            string strCmd = @"Direct
						IF NOT EXISTS(SELECT* FROM sysobjects WHERE name= 'InvoiceKZUFormSourceInfo' and xtype = 'U')
						CREATE TABLE [dbo].[InvoiceKZUFormSourceInfo](
						[ID] [bigint] IDENTITY(1,1) NOT NULL,
						[UFormID] [bigint] NOT NULL,
						[RegisterNum] [nchar](255) NULL,								
						[LastUpdateDate] [datetime] NULL,
						[InputDate] [datetime] NULL,
						[Tin] [nchar](31) NULL)";
            GlobalData.WHPro.dbApp.ExecuteNonQuery(strCmd);
            LoadUFormUpdates();
        }

        /// <summary>
        /// Runs a single pass with no direction, in pages of 100. The cursor starts at the newest
        /// stored row's LastUpdateDate and UFormId and then follows each response's lastEventDate
        /// and lastUFormId. The variable invoiceId holds a UForm id here.
        /// </summary>
        private void LoadUFormUpdates()
        {
            UFormQueryUpdatesResponse queryResponse = new UFormQueryUpdatesResponse();
            InvoiceKZUFormSourceInfoRow lastUpdateRow = InvoiceKZUFormSourceInfoRow.GetLastUpdateRow();

            DateTime queryDate = lastUpdateRow.LastUpdateDate;
            long invoiceId = lastUpdateRow.UFormId;

            bool going = !token.IsCancellationRequested;

            while (going)
            {
                if (UFormWebServiceOperationsFacade.queryUpdates(out queryResponse, queryDate, invoiceId, 100, true, true))
                {
                    if (queryResponse.uFormInfoList.Length > 0)
                    {
                        try
                        {
                            foreach (UFormInfo invoiceInfo in queryResponse.uFormInfoList)
                            {
                                if (token.IsCancellationRequested)
                                    break;
                                // UForms without a registration number are skipped, while the
                                // cursor still advances past them.
                                if (!string.IsNullOrEmpty(invoiceInfo.registrationNumber))
                                {
                                    InvoiceKZUFormSourceInfoRow invoiceKZEsfSourceInfoRow = new InvoiceKZUFormSourceInfoRow(0, invoiceInfo.uFormId, invoiceInfo.registrationNumber, invoiceInfo.lastUpdateDate, invoiceInfo.inputDate, SessionDataManagerFacade.getSessionTin());
                                    // Rows are deduplicated on LastUpdateDate, UFormId and Tin
                                    // only.
                                    if (!InvoiceKZUFormSourceInfoRow.HasUFormSourceInfoRow(invoiceKZEsfSourceInfoRow.LastUpdateDate, invoiceKZEsfSourceInfoRow.UFormId, invoiceKZEsfSourceInfoRow.Tin))
                                        InvoiceKZUFormSourceInfoRow.InsertUFormSourceInfoRow(invoiceKZEsfSourceInfoRow);
                                }
                            }

                            if (queryResponse.lastBlock || token.IsCancellationRequested)
                                going = false;

                            queryDate = queryResponse.lastEventDate;
                            invoiceId = queryResponse.lastUFormId;
                        }
                        catch (Exception ex)
                        {
                            SessionDataManagerFacade.WriteLog(ex.Message + "\n" + ex.StackTrace);
                            going = false;
                        }
                    }
                    else
                        going = false;
                }
                else
                    going = false;
            }

            // Set whenever the pass ends without an exception escaping the per-page handler.
            UFormSourceInfoTable_UpdateComplete = true;
        }

        /// <summary>
        /// Asks OperationRow for the accounts that have operations of operType between from and to,
        /// and wraps each account in a MyOperationInfo, keeping the order returned. If no accounts
        /// are found, the result is an empty list.
        /// </summary>
        private List<MyOperationInfo> LoadOperationList(DateTime from, DateTime to, int operType)
        {
            List<MyOperationInfo> result = new List<MyOperationInfo>();

            List<int> accountList = OperationRow.GetAcctsByDates(from, to, operType);

            foreach (var acct in accountList)
            {
                result.Add(new MyOperationInfo(acct, operType));
            }

            return result;
        }

        /// <summary>
        /// Sales are loaded with operType 2 over the view model's current DateFrom..DateTo range.
        /// </summary>
        private void LoadSaleList()
        {
            sourceSaleList = LoadOperationList(DateFrom, DateTo, 2);
        }

        /// <summary>
        /// Builds a fixed list with no database date filter: accounts 10312 through 10349
        /// inclusive, 38 entries, each with operType 2.
        /// </summary>
        private List<MyOperationInfo> LoadOperationList2()
        {
            List<MyOperationInfo> result = new List<MyOperationInfo>();

            for (int i = 10312; i < 10350; i++)
            {
                result.Add(new MyOperationInfo(i, 2));
            }

            return result;
        }

        /// <summary>
        /// Replaces sourceSaleList with the fixed account list from LoadOperationList2.
        /// </summary>
        private void LoadSaleList2()
        {
            sourceSaleList = LoadOperationList2();
        }

        /// <summary>
        /// Replaces sale entries that belong to a merge group with one combined entry per group.
        /// For example, if entries [A, B, C] have A and C merged into M, the loop leaves [B], and M
        /// is appended as one entry built from M's source accounts.
        /// </summary>
        private void LoadMergedSales()
        {
            List<int> mergedOperAccts = new List<int>();

            int i = 0;
            // The index advances only when nothing was removed, because Remove shifts the next
            // entry into position i.
            while (i < sourceSaleList.Count)
            {
                int mergedAcct = InvoiceKZOperationInfoRow.GetMergedAcct(sourceSaleList[i].Acct);
                if (mergedAcct != 0)
                {
                    // Each merged account is collected once, even when several of its sources
                    // appear in the list.
                    if (!mergedOperAccts.Contains(mergedAcct))
                        mergedOperAccts.Add(mergedAcct);
                    sourceSaleList.Remove(sourceSaleList[i]);
                }
                else
                {
                    i++;
                }
            }

            foreach (int mergedAcct in mergedOperAccts)
            {
                // Combined entries go after the surviving unmerged ones, each built from every
                // source account that GetSrcAccts returns for its group.
                sourceSaleList.Add(new MyOperationInfo(InvoiceKZOperationInfoRow.GetSrcAccts(mergedAcct), 2));
            }
        }

        /// <summary>
        /// Deliveries are loaded with operType 1 over the same date range.
        /// </summary>
        private void LoadDeliveryList()
        {
            sourceDeliveryList = LoadOperationList(DateFrom, DateTo, 1);
        }

        /// <summary>
        /// Runs synchronously on the dispatcher thread, since FiltredSaleCollection is bound to the
        /// UI. An entry is kept when the operator of its first operation row belongs to
        /// SelectedRegistrationObject, or has registration object 0 while
        /// DefaultRegistrationRow.IsDefault is -1. Its UserRealTime must also lie within
        /// DateFrom..DateTo inclusive.
        /// </summary>
        private void RefilterSale()
        {
            dispatcher.Invoke(() =>
                {
                    FiltredSaleCollection.Clear();
                    foreach (MyOperationInfo myOperationInfo in sourceSaleList)
                    {
                        if (token.IsCancellationRequested)
                            break;

                        // Entries without operation rows are never shown.
                        if (myOperationInfo.OperationRows.Count > 0)
                        {
                            if (SessionDataManagerFacade.getRegistrationOnbjectId(myOperationInfo.OperationRows[0].OperatorId) == SelectedRegistrationObject.Id || (SessionDataManagerFacade.getRegistrationOnbjectId(myOperationInfo.OperationRows[0].OperatorId) == 0 && DefaultRegistrationRow.IsDefault==-1))
                            {
                                if (DateTime.Compare(myOperationInfo.OperationRows[0].UserRealTime, DateFrom) >=0 && DateTime.Compare(myOperationInfo.OperationRows[0].UserRealTime, DateTo) <=0)
                                    FiltredSaleCollection.Add(myOperationInfo);
                            }
                        }
                    }
                    // Reached even after cancellation, because the break only leaves the loop; of
                    // the filter methods here, only this one clears IsLoading.
                    IsLoading = false;
                }
             );
        }

        /// <summary>
        /// Filters deliveries the same way as sales, except that operators without a registration
        /// object are not kept. On cancellation, return leaves the lambda with a partly filled
        /// collection.
        /// </summary>
        private void RefilterDelivery()
        {
            dispatcher.Invoke(() =>
            {
                FiltredDeliveryCollection.Clear();
                foreach (MyOperationInfo myOperationInfo in sourceDeliveryList)
                {
                    if (token.IsCancellationRequested)
                        return;

                    if (myOperationInfo.OperationRows.Count > 0)
                    {
                        if (SessionDataManagerFacade.getRegistrationOnbjectId(myOperationInfo.OperationRows[0].OperatorId) == SelectedRegistrationObject.Id)
                        {
                            if (DateTime.Compare(myOperationInfo.OperationRows[0].UserRealTime, DateFrom) >= 0 && DateTime.Compare(myOperationInfo.OperationRows[0].UserRealTime, DateTo) <= 0)
                                FiltredDeliveryCollection.Add(myOperationInfo);
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Clears the bound collection and copies the list into it on the dispatcher thread;
        /// cancellation stops the copy midway and leaves only the items already added.
        /// </summary>
        private void FillCollection<T>(ObservableCollection<T> collection, List<T> list)
        {
            dispatcher.Invoke(() =>
            {
                collection.Clear();
                foreach (T item in list)
                {
                    if (token.IsCancellationRequested)
                        return;
                    collection.Add(item);
                }
            });
        }

        /// <summary>
        /// Filters the lists in a fixed order: sales, deliveries, SNT, ESF, UForm. A list is
        /// skipped while it is still null or once cancellation is requested. LoadMsg is set and
        /// logged before each step, so the progress text names the list being filtered.
        /// </summary>
        private void RefilterCollections()
        {
            if (sourceSaleList != null && !token.IsCancellationRequested)
            {
                LoadMsg = "Обработка списка продаж";
                SessionDataManagerFacade.WriteLog(LoadMsg);
                RefilterSale();
            }

            if (sourceDeliveryList != null && !token.IsCancellationRequested)
            {
                LoadMsg = "Обработка списка приходов";
                 SessionDataManagerFacade.WriteLog(LoadMsg);
                RefilterDelivery();
            }

            if (sourceSntList != null && !token.IsCancellationRequested)
            {
                LoadMsg = "Обработка списка СНТ";
                SessionDataManagerFacade.WriteLog(LoadMsg);
                RefilterSnt();
            }

            if (sourceInvoiceList != null && !token.IsCancellationRequested)
            {
                LoadMsg = "Обработка списка ЭСФ";
                SessionDataManagerFacade.WriteLog(LoadMsg);
                RefilterEsf();
            }

            if (sourceUFormList != null && !token.IsCancellationRequested)
            {
                LoadMsg = "Обработка списка ЮФорм";
                SessionDataManagerFacade.WriteLog(LoadMsg);
                RefilterUForm();
            }
        }

        /// <summary>
        /// Makes one QueryInvoice call for DateFrom..DateTo and the current Direction, then
        /// converts each returned invoice. Progress such as "Загрузка (3/120)" is written to
        /// LoadMsg and the log per item. If the call fails, the result is an empty list.
        /// </summary>
        private List<MyInvoiceInfo2> LoadInvoices()
        {
            List<MyInvoiceInfo2> result = new List<MyInvoiceInfo2>();

            QueryInvoiceResponse queryResponse;

            if (InvoiceServiceOperationsFacade.QueryInvoice(out queryResponse, DateFrom, DateTo, Direction))
            {
                int i = 0;
                foreach (InvoiceInfo invoiceInfo in queryResponse.invoiceInfoList)
                {
                    if (token.IsCancellationRequested)
                        break;
                    i++;
                    LoadMsg = string.Format("Загрузка ({0}/{1})", i, queryResponse.invoiceInfoList.Length);
                    SessionDataManagerFacade.WriteLog(LoadMsg);
                    GetMyInvoiceInfo2(invoiceInfo, ref result);
                }
            }

            return result;
        }

        /// <summary>
        /// Parses the invoice body, copies its identifiers and status, derives the action flags,
        /// adds the result to the list and then fills its account number. Any exception is caught
        /// and ignored; an unparsable body or an empty product list leaves that invoice out of the
        /// list.
        /// </summary>
        private void GetMyInvoiceInfo2(InvoiceInfo invoiceInfo, ref List<MyInvoiceInfo2> list)
        {
            try
            {
                MyInvoiceInfo2 myInvoiceInfo = new MyInvoiceInfo2();
                // The direction comes from the view model's Direction, not from the invoice data.
                myInvoiceInfo.direction = (Direction == ENUMs.Direction.INBOUND) ? InvoiceDirection.INBOUND : InvoiceDirection.OUTBOUND;
                myInvoiceInfo.Invoice = ParsingManager.getInvoiceFromBodyString(invoiceInfo.invoiceBody);
                myInvoiceInfo.invoiceId = invoiceInfo.invoiceId;
                myInvoiceInfo.inputDate = invoiceInfo.inputDate;
                myInvoiceInfo.invoiceStatus = invoiceInfo.invoiceStatus;
                myInvoiceInfo.cancelReason = invoiceInfo.cancelReason;
                // Both invoiceNumber and registrationNumber receive the registration number.
                myInvoiceInfo.invoiceNumber = invoiceInfo.registrationNumber;
                myInvoiceInfo.registrationNumber = invoiceInfo.registrationNumber;

                int productCount = myInvoiceInfo.Invoice.productSet.products.Count;
                // IsOnSnt is false only when the first product's catalogTruId is exactly "1".
                // Indexing products[0] throws on an empty product set, and the catch below absorbs
                // that.
                myInvoiceInfo.IsOnSnt = !(myInvoiceInfo.Invoice.productSet.products[0].catalogTruId == "1");

                // Only inbound invoices are passed to IsExistInvoiceInDb.
                if (myInvoiceInfo.direction == InvoiceDirection.INBOUND)
                    SessionDataManagerFacade.IsExistInvoiceInDb(myInvoiceInfo);

                // Both flags use the same test: they are true only for an outbound invoice whose
                // type is not ADDITIONAL_INVOICE and whose status is CREATED or DELIVERED. An
                // ordinary outbound DELIVERED invoice gets true for both; any inbound one gets
                // false.
                myInvoiceInfo.CanCreateFixedInvoice = myInvoiceInfo.Invoice.invoiceType != ENUMs.InvoiceType.ADDITIONAL_INVOICE &&
                    myInvoiceInfo.direction == InvoiceDirection.OUTBOUND &&
                    (myInvoiceInfo.invoiceStatus == InvoiceStatus.CREATED ||
                    myInvoiceInfo.invoiceStatus == InvoiceStatus.DELIVERED);

                myInvoiceInfo.CanCreateAdditionalInvoice = myInvoiceInfo.Invoice.invoiceType != ENUMs.InvoiceType.ADDITIONAL_INVOICE &&
                    myInvoiceInfo.direction == InvoiceDirection.OUTBOUND &&
                    (myInvoiceInfo.invoiceStatus == InvoiceStatus.CREATED ||
                    myInvoiceInfo.invoiceStatus == InvoiceStatus.DELIVERED);
                // The item is added before FillAcctNumber runs, so an exception thrown there still
                // leaves the invoice in the list.
                list.Add(myInvoiceInfo);

                SessionDataManagerFacade.FillAcctNumber(myInvoiceInfo);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Keeps invoices whose direction enum name equals the view model's Direction name, which
        /// compares two different enum types through ToString. Their Invoice.date, parsed with
        /// DateTime.Parse, must fall within DateFrom..DateTo inclusive. Runs on the dispatcher
        /// thread and returns early on cancellation.
        /// </summary>
        private void RefilterEsf()
        {
            dispatcher.Invoke(() =>
                {
                    FiltredInvoiceCollection.Clear();
                    foreach (MyInvoiceInfo2 invoiceInfo in sourceInvoiceList)
                    {
                        if (token.IsCancellationRequested)
                            return;

                        if (invoiceInfo.direction.ToString() == Direction.ToString())
                        {
                                if (DateTime.Compare(DateTime.Parse(invoiceInfo.Invoice.date), DateFrom) >= 0 && DateTime.Compare(DateTime.Parse(invoiceInfo.Invoice.date), DateTo) <= 0)
                                    FiltredInvoiceCollection.Add(invoiceInfo);
                        }
                    }
                }
            );
        }

        /// <summary>
        /// Makes one queryUpdate call with DateFrom and Direction and converts each SNT returned.
        /// GetMySntInfo has no handler, so a parsing failure propagates out of this method. If the
        /// call fails, the result is an empty list.
        /// </summary>
        private List<MySntInfo> LoadSnts()
        {
            List<MySntInfo> result = new List<MySntInfo>();

            SntQueryUpdatesResponse queryResponse;

            if (SntWebServiceOperationFacade.queryUpdate(out queryResponse, DateFrom, Direction))
            {
                foreach (SntInfo sntInfo in queryResponse.sntInfoList)
                {
                    if (token.IsCancellationRequested)
                        break;
                    GetMySntInfo(sntInfo, ref result);
                }
            }

            return result;
        }

        /// <summary>
        /// Builds a display record from the parsed SNT body and its service metadata, appends it to
        /// the list and then fills its account number.
        /// </summary>
        private void GetMySntInfo(SntInfo sntInfo, ref List<MySntInfo> list)
        {
            MySntInfo newMySntInfo = new MySntInfo();
            newMySntInfo.Snt = ParsingManager.getSntFromBodyString(sntInfo.documentInfo.sntBody);
            newMySntInfo.registrationNumber = sntInfo.registrationNumber;
            newMySntInfo.status = sntInfo.status;
            newMySntInfo.cancelReason = sntInfo.cancelReason;
            // Direction is taken from the view model: OUTBOUND maps to OUTBOUND, and every other
            // value maps to INBOUND.
            newMySntInfo.direction = (Direction == ENUMs.Direction.OUTBOUND) ? SntDirection.OUTBOUND : SntDirection.INBOUND;
            // The total adds totalPriceWithTax from the general product set and the nine special
            // sets. For example, 100 in products plus 20 in tobacco, with all others 0, gives 120.
            // Every one of these sets must be non-null for the sum to be computed.
            newMySntInfo.totalSum = newMySntInfo.Snt.productSet.totalPriceWithTax +
                newMySntInfo.Snt.alcoholSet.ethanolProductSet.totalPriceWithTax +
                newMySntInfo.Snt.alcoholSet.wineMaterialProductSet.totalPriceWithTax +
                newMySntInfo.Snt.alcoholSet.alcoholBeerProductSet.totalPriceWithTax +
                newMySntInfo.Snt.alcoholSet.alcoholExceptBeerProductSet.totalPriceWithTax +
                newMySntInfo.Snt.oilSet.totalPriceWithTax +
                newMySntInfo.Snt.biofuelSet.totalPriceWithTax +
                newMySntInfo.Snt.tobaccoSet.totalPriceWithTax +
                newMySntInfo.Snt.otherProductWithDigitalMarkSet.totalPriceWithTax +
                newMySntInfo.Snt.exportControlProductSet.totalPriceWithTax;
            newMySntInfo.sntId = sntInfo.sntId;
            // The date is kept as a day.month.four-digit-year display string rather than a
            // DateTime.
            newMySntInfo.lastUpdateDate = sntInfo.lastUpdateDate.ToString("dd.MM.yyyy");
            // A corrected SNT can be created only for an outbound SNT in NOT_VIEWED or DELIVERED
            // status.
            newMySntInfo.CanCreateFixedSnt = (newMySntInfo.direction == SntDirection.OUTBOUND) && (newMySntInfo.status == SntStatus.NOT_VIEWED || newMySntInfo.status == SntStatus.DELIVERED);

            list.Add(newMySntInfo);

            // FillAcctNumber runs after the record is already in the list.
            SessionDataManagerFacade.FillAcctNumber(newMySntInfo);
        }
    }
}
