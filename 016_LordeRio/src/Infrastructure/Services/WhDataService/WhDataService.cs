/*
 * Reads goods, partners and users from the shared GlobalData.WHPro nomenclatures, and runs SQL
 * text through its dbApp to update goods, store supplier item aliases and look up incoming
 * purchases. Nomenclature reads use a Find-then-read pattern: Find positions the nomenclature, and
 * then its Good, Partner or User property is read, so both steps sit inside one lock on
 * lockObject. Both alias methods build the same key, 'VSDCItem|tin|code', in the Configuration
 * table and store the good id as text. Every string placed into SQL goes through EscapeSql, and
 * each dbApp method except UpdateGoodsCatalog1 catches every exception and returns null or false.
 */
using Telbebex.Common;
using static Telbebex.Common.CommonModule;
using Telbebex.Nomenclatures;
using System;
using System.Data;
using System.Linq;

namespace LordeRio.Infrastructure.Services.WhDataService
{
    public class WhDataService : IWhDataService
    {
        /// <summary>
        /// This is a per-instance lock. It keeps each Find together with the read of Good, Partner
        /// or User that follows it, so another call on the same instance cannot move the
        /// nomenclature between the two steps.
        /// </summary>
        private object lockObject = new object();

        /// <summary>
        /// Doubles each single quote so the value can sit inside a '...' SQL literal; for example,
        /// O'Brien becomes O''Brien. Null stays null, and interpolating null gives an empty string,
        /// so the SQL receives ''.
        /// </summary>
        private static string EscapeSql(string value)
        {
            return value?.Replace("'", "''");
        }

        public TGood[] GetAllGoods()
        {
            DataTable table;
            lock (lockObject)
            {
                // Loading the goods and taking their table happen under the lock; the rows are
                // then copied into an array outside it.
                TelbebexUtilityCenter.GlobalData.WHPro.LoadGoods();
                table = TelbebexUtilityCenter.GlobalData.WHPro.goods.NomenclatureDataSet.Tables[0];
            }
            var elementArray = table.AsEnumerable().ToArray();
            var resultTGood = new TGood[elementArray.Length];

            // Each row takes the lock separately, so other calls on this instance can run between
            // rows. A table with IDs 5, 9 and 12 gives three Find calls and three goods in table
            // order; an empty table gives an empty array.
            for (long i = 0; i < elementArray.Length; i++)
            {
                lock (lockObject)
                {
                    // The cast requires the ID column to hold int values; any other type throws
                    // InvalidCastException, and this method does not catch it.
                    TelbebexUtilityCenter.GlobalData.WHPro.goods.Find((int)elementArray[i]["ID"]);
                    resultTGood[i] = TelbebexUtilityCenter.GlobalData.WHPro.goods.Good;
                }
            }

            return resultTGood;
        }

        public TGood GetGoodsById(int id)
        {
            TGood result;
            lock (lockObject)
            {
                TelbebexUtilityCenter.GlobalData.WHPro.goods.Find(id);
                result = TelbebexUtilityCenter.GlobalData.WHPro.goods.Good;
            }

            return result;
        }

        public void UpdateGoodsCatalog1(int id, string resultCatalog1)
        {
            lock (lockObject)
            {
                // id is an int and is interpolated directly; only the text value needs EscapeSql.
                TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery($"Update Goods Set Catalog1 = '{EscapeSql(resultCatalog1)}' Where ID = {id}");
                // Goods are reloaded before the lock is released, so no other call on this
                // instance reads goods between the update and the reload.
                TelbebexUtilityCenter.GlobalData.WHPro.goods.Load();
            }
        }

        public TPartner[] GetAllPartners()
        {
            DataTable table;
            lock (lockObject)
            {
                // Partners come from LoadNomenclatures(true), not from a partner-specific load;
                // GetAllUsers makes the same call.
                TelbebexUtilityCenter.GlobalData.WHPro.LoadNomenclatures(true);
                table = TelbebexUtilityCenter.GlobalData.WHPro.partners.NomenclatureDataSet.Tables[0];
            }

            var elementArray = table.AsEnumerable().ToArray();
            var resultTPartners = new TPartner[elementArray.Length];

            // Uses the same per-row Find-then-read as GetAllGoods, taking one lock per row.
            for (long i = 0; i < elementArray.Length; i++)
            {
                lock (lockObject)
                {
                    TelbebexUtilityCenter.GlobalData.WHPro.partners.Find((int)elementArray[i]["ID"]);
                    resultTPartners[i] = TelbebexUtilityCenter.GlobalData.WHPro.partners.Partner;
                }
            }

            return resultTPartners;
        }

        public TPartner GetPartnerById(int id)
        {
            TPartner result;
            lock (lockObject)
            {
                TelbebexUtilityCenter.GlobalData.WHPro.partners.Find(id);
                result = TelbebexUtilityCenter.GlobalData.WHPro.partners.Partner;
            }

            return result;
        }

        public TUser[] GetAllUsers()
        {
            DataTable table;
            lock (lockObject)
            {
                TelbebexUtilityCenter.GlobalData.WHPro.LoadNomenclatures(true);
                table = TelbebexUtilityCenter.GlobalData.WHPro.users.NomenclatureDataSet.Tables[0];
            }

            var elementArray = table.AsEnumerable().ToArray();
            var resultTUser = new TUser[elementArray.Length];

            for (long i = 0; i < elementArray.Length; i++)
            {
                lock (lockObject)
                {
                    // Applies the same int cast on ID as the goods and partner loops.
                    TelbebexUtilityCenter.GlobalData.WHPro.users.Find((int)elementArray[i]["ID"]);
                    resultTUser[i] = TelbebexUtilityCenter.GlobalData.WHPro.users.User;
                }
            }

            return resultTUser;
        }

        public TUser GetUserById(int id)
        {
            TUser result;
            lock (lockObject)
            {
                TelbebexUtilityCenter.GlobalData.WHPro.users.Find(id);
                result = TelbebexUtilityCenter.GlobalData.WHPro.users.User;
            }

            return result;
        }

        public bool SetAliasForGoodID(int goodId, string supplierTin, string itemCode)
        {
            // The key carries its own surrounding quotes and is placed into the SQL as is; tin 123
            // and code A'1 give 'VSDCItem|123|A''1'.
            string key = $"'VSDCItem|{EscapeSql(supplierTin)}|{EscapeSql(itemCode)}'";
            try
            {
                var dataSetQueryResult = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset($"Direct Select * From Configuration Where [Key] = {key}");
                // If no row exists, the alias is new and is inserted with UserID -1; otherwise its
                // Value is overwritten, so saving the same key again replaces the good id.
                if (dataSetQueryResult.Tables[0].Rows.Count == 0)
                {
                    // goodId is stored as quoted text, and GetGoodByAlias parses it back with
                    // int.Parse.
                    var insertQuery = $"INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES({key},'{goodId}', -1)";
                    TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery(insertQuery);
                }
                else
                {
                    TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteNonQuery($"Direct Update Configuration Set [Value] = '{goodId}' Where [Key] = {key}");
                }
            }
            catch (Exception ex)
            {
                // A failure in the select, the insert or the update all end here as false; the
                // result does not say which step failed.
                return false;
            }

            return true;
        }

        public TGood? GetGoodByAlias(string supplierTin, string itemCode)
        {
            string key = $"'VSDCItem|{EscapeSql(supplierTin)}|{EscapeSql(itemCode)}'";
            try
            {
                // Builds the key the same way as SetAliasForGoodID, so an alias saved there is
                // found here.
                var dataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset($"Direct Select * From Configuration Where [Key] = {key}").Tables[0];
                if (dataTable.Rows.Count == 0)
                {
                    return null;
                }

                // Only the first row is used. A Value that is not an integer makes int.Parse
                // throw, and the catch turns that into null, the same result as a missing alias.
                var value = dataTable.Rows[0].Field<string>("Value");
                var parsedId = int.Parse(value);
                // Goes through GetGoodsById, so the good is read under lockObject.
                var goodResult = GetGoodsById(parsedId);
                return goodResult;
            }
            catch (Exception ex)
            {

                return null;
            }
        }

        public long? GetAcctByIncomingPurchase(string supplierTin, string spplrInvcNo)
        {
            // Joins operations to documents by Acct and to partners by PartnerID, keeping rows
            // whose partner Bulstat equals supplierTin and whose document InvoiceNumber equals
            // spplrInvcNo.
            string query = $"SELECT d.* " +
                $"FROM Operations as o" +
                $" INNER JOIN Documents d ON o.Acct = d.Acct " +
                $" INNER JOIN Partners p ON p.ID = o.PartnerID " +
                $"WHERE p.Bulstat = '{EscapeSql(supplierTin)}' and d.InvoiceNumber = '{EscapeSql(spplrInvcNo)}'";

            try
            {
                var dataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
                if (dataTable.Rows.Count == 0)
                {
                    return null;
                }

                // Takes the first row's Acct as an int and widens it to long; if the column is not
                // an int, Field throws and the result is null.
                var dbAcct = dataTable.Rows[0].Field<int>("Acct");
                return dbAcct;
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        public bool IsIncomingPurchaseApproved(string supplierTin, string spplrInvcNo)
        {
            // A purchase counts as approved when ECRReceipts has any row whose ReceiptID is the
            // invoice number and whose ECRID is the supplier tin.
            string query = $"SELECT * FROM ECRReceipts Where ReceiptID = '{EscapeSql(spplrInvcNo)}' and ECRID = '{EscapeSql(supplierTin)}'";

            try
            {
                var dataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
                if (dataTable.Rows.Count == 0)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                // An error returns false, the same as finding no matching row.
                return false;
            }
        }

        public TPartner? GetPartnerByBulstat(string supplierTin)
        {
            try
            {
                // If several partners share the Bulstat, the first returned row is used, and its
                // ID is resolved through GetPartnerById under lockObject.
                var dataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset($"Direct Select * From Partners Where Bulstat = '{EscapeSql(supplierTin)}'").Tables[0];
                if (dataTable.Rows.Count == 0)
                {
                    return null;
                }

                var id = dataTable.Rows[0].Field<int>("ID");
                var partnerResult = GetPartnerById(id);
                return partnerResult;
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        public bool IsIncomingImmportedItemApproved(string taskCode)
        {
            // Matches on ReceiptID only, with no ECRID condition, unlike
            // IsIncomingPurchaseApproved; any matching row returns true.
            string query = $"SELECT * FROM ECRReceipts Where ReceiptID = '{EscapeSql(taskCode)}'";

            try
            {
                var dataTable = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
                if (dataTable.Rows.Count == 0)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
    }
}
