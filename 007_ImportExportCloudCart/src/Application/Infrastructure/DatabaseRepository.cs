using ImportExportCloudCart.Application.Helpers;
using Telbebex.Data;
using TelbebexUtilityCenter;
using System;
using System.Data;
using System.Collections.Generic;
using System.Windows.Forms;
using static Telbebex.Common.CommonModule;

namespace ImportExportCloudCart.Application.Infrastructure
{
    class DatabaseRepository
    {
        private readonly string _webaddress;
        private readonly Database.DatabaseTypes _dbType = GlobalData.WHPro.dbApp.DatabaseType;
        private bool? _pricesIncludeVAT = null;

        internal DatabaseRepository(string webaddress)
        {
            _webaddress = webaddress;
        }

        internal bool PricesIncludeVAT
        {
            get
            {
                if (_pricesIncludeVAT == null)
                {
                    _pricesIncludeVAT = CheckIfPricesIncludeVAT();
                }

                return _pricesIncludeVAT.Value;
            }
        }

        private bool CheckIfPricesIncludeVAT()
        {
            string query = @"SELECT [Value] FROM [Configuration] WHERE [Key] = 'configkey20'";
            bool result = false;

            try
            {
                int.TryParse(GlobalData.WHPro?.dbApp.ExecuteScalar(query).ToString(), out int includeVAT);

                if (includeVAT == -1)
                {
                    result = true;
                }

                return result;
            }
            catch
            {
                return result;
            }
        }

        /// <summary>
        /// Method used to get all goods groups including only ID, Name and Code.
        /// </summary>
        /// <returns>Returns a DataTable containing ID, Name </returns>
        internal DataTable GetAllGoodsGroups()
        {
            return GlobalData.WHPro.dbApp.ExecuteDataset($"SELECT [ID], [Name], [Code] FROM [GoodsGroups]").Tables[0];
        }

        /// <summary>
        /// Method used to get the Store table with corresponding 
        /// data for the choosen price and groups
        /// </summary>
        /// <param name="priceGroup">Price which will be used</param>
        /// <param name="goodsGroupList">List of chosen goods groups</param>
        /// <param name="objectsGroupsList">List of chosen objects groups</param>
        /// <param name="ignoreZeroQuantity">Ignore goods with quantity that is equle to or less than zero</param>
        /// <returns>Returns a DataTable containig the Store with corresponding
        /// data for the choosen price and groups</returns>
        internal DataTable GetStore(MIPrices priceGroup, string goodsGroupList, string objectsGroupsList, bool ignoreZeroQuantity)
        {
            string goodsGroups = goodsGroupList.TrimEnd(';').Replace(";", "','");
            string objectsGroups = objectsGroupsList.TrimEnd(';').Replace(";", "','");
            string query = string.Empty;
            string includeQuantity = ignoreZeroQuantity ? "AND s.Qtty >= 0.001" : "";

            if (!string.IsNullOrEmpty(objectsGroupsList))
            {
                query = $@"SELECT  
                    s.GoodID AS ID,
                    1 AS ObjectID,
                    s.GoodID,
                    s.Qtty AS Qtty,
                    CAST(g.PriceOut{(int)priceGroup} AS decimal(11,2)) AS Price,
                    '' AS Lot,
                    1 AS LotID,
                    s.GoodID AS LotOrder
                FROM
                    Store s LEFT JOIN   
                    Goods g ON g.ID = s.GoodID LEFT JOIN
                    GoodsGroups gg ON gg.ID = ABS(g.GroupID) LEFT JOIN
                    Objects obj ON obj.ID = s.ObjectID LEFT JOIN
                    ObjectsGroups og ON og.ID = ABS(obj.GroupID)
                WHERE 1=1 
                    AND s.GoodID > 1
                    AND og.Name IN ('{objectsGroups}')
                    {includeQuantity}
                ";
            }
            else
            {
                query = $@"SELECT  
                    s.GoodID AS ID,
                    1 AS ObjectID,
                    s.GoodID,
                    s.Qtty AS Qtty,
                    CAST(g.PriceOut{(int)priceGroup} AS decimal(11,2)) AS Price,
                    '' AS Lot,
                    1 AS LotID,
                    s.GoodID AS LotOrder
            FROM  
                Store s LEFT JOIN
                Goods g ON g.ID = s.GoodID LEFT JOIN
                GoodsGroups gg ON gg.ID = ABS(g.GroupID)
            WHERE 1=1
                AND s.GoodID > 1
                AND gg.Name IN ('{goodsGroups}')
                {includeQuantity}
            ";
            }
           
            return GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
        }

        /// <summary>
        /// Method used to get the Store table with corresponding data for the choosen price and groups
        /// </summary>
        /// <param name="objectsGroupsList">List of chosen objects groups</param>
        /// <param name="price">Price which will be used</param>
        /// <param name="priceWithDiscount">Price with discount</param>
        /// <param name="ignoreZeroQuantity">Ignore goods with quantity that is equle to or less than zero</param>
        /// <returns>Returns a DataTable containig the Store with corresponding data for the choosen price and groups</returns>
        internal DataTable GetStoreByObjectsGroups(string objectsGroupsList, MIPrices price, MIPrices priceWithDiscount, bool ignoreZeroQuantity)
        {
            string includeQuantity = ignoreZeroQuantity ? "AND s.Qtty >= 0.001" : "";

            return GlobalData.WHPro.dbApp.ExecuteDataset($@"SELECT
                    g.ID AS ID,
                    1 AS ObjectID,
                    SUM(ISNULL(s.Qtty,0)) AS Qtty,
                    MAX(CAST(g.PriceOut{(int)price} AS decimal(11,2))) AS Price,
                    MAX(CAST(g.PriceOut{(int)priceWithDiscount} AS decimal(11,2))) AS DiscountPrice,
                    '' AS Lot,
                    1 AS LotID,
                    g.ID AS LotOrder,
                    obj.Name AS ObjectName
                FROM    
                    Goods g LEFT JOIN   
                    Store s ON g.ID = s.GoodID LEFT JOIN
                    GoodsGroups gg ON gg.ID = ABS(g.GroupID) LEFT JOIN
                    Objects obj ON obj.ID = s.ObjectID LEFT JOIN
                    ObjectsGroups og ON og.ID = ABS(obj.GroupID)
                WHERE 1=1
                    AND g.ID > 1  
                    AND (og.Name IN ('{objectsGroupsList}') OR og.Name Is Null)
                    {includeQuantity}
                GROUP BY g.ID, obj.Name
                ORDER BY g.ID").Tables[0];
        }

        /// <summary>
        /// Method used to get the Store table with corresponding data for the choosen price and groups
        /// </summary>
        /// <param name="goodsGroupList">List of chosen goods groups</param>
        /// <param name="price">Price which will be used</param>
        /// <param name="priceWithDiscount">Price with discount</param>
        /// <param name="ignoreZeroQuantity">Ignore goods with quantity that is equle to or less than zero</param>
        /// <returns>Returns a DataTable containig the Store with corresponding data for the choosen price and groups</returns>
        internal DataTable GetStoreByGoodsGroups(string goodsGroupList, MIPrices price, MIPrices priceWithDiscount, bool ignoreZeroQuantity)
        {
            string includeQuantity = ignoreZeroQuantity ? "AND s.Qtty >= 0.001" : "";
            return GlobalData.WHPro.dbApp.ExecuteDataset($@"SELECT  
                    g.ID AS ID,
                    1 AS ObjectID,
                    SUM(ISNULL(s.Qtty,0)) AS Qtty,
                    MAX(CAST(g.PriceOut{(int)price} AS decimal(11,2))) AS Price,
                    MAX(CAST(g.PriceOut{(int)priceWithDiscount} AS decimal(11,2))) AS DiscountPrice,
                    '' AS Lot,
                    1 AS LotID,
                    g.ID AS LotOrder,
                    obj.Name AS ObjectName
                FROM 
                    Goods g LEFT JOIN 
                    Store s ON g.ID = s.GoodID LEFT JOIN 
                    Objects obj ON s.ObjectId = obj.ID LEFT JOIN 
                    GoodsGroups gg ON gg.ID = ABS(g.GroupID)
                WHERE 1=1
                    AND g.ID > 1
                    AND (gg.Name IN ('{goodsGroupList}') OR gg.Name Is Null)
                    {includeQuantity}
                GROUP BY g.ID, obj.Name
                ORDER BY g.ID").Tables[0];
        }

        /// <summary>
        /// Method used to get the required goods fields in Goods table
        /// </summary>
        /// <param name="goodsGroupsExport">List of goods groups for exporting them</param>
        /// <returns>Returns a DataTable containig the required goods fields in Goods table</returns>
        internal DataTable GetGoods(string goodsGroupsExport)
        {
            string lastSend = LastSendID();
            string param = FormatedValues(GlobalData.WHPro.dbApp.DatabaseType);

            if (string.IsNullOrEmpty(goodsGroupsExport))
            {
                string query = $@"SELECT 
                    g.ID, g.Code, g.BarCode1, g.BarCode2, g.BarCode3, g.Catalog1, g.Catalog2,
			        g.Catalog3, g.Name, g.Name2, g.Measure1, g.Measure2, g.Ratio,
			        {param}
			        g.Description,
			        g.Type,
			        g.IsRecipe, 
                    g.TaxGroup,
			        g.IsVeryUsed,
			        g.GroupID,
			        g.Deleted,
                    vg.VATValue AS VATPercent
                FROM  (Goods g LEFT JOIN
                    GoodsGroups gg ON gg.ID = ABS(g.GroupID)) LEFT JOIN
                    VATGroups vg ON vg.ID = g.TaxGroup
                WHERE 1=1
                    AND g.ID > {lastSend}";

                return GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
            }
            else
            {
                string query = $@"SELECT 
                    g.ID, g.Code, g.BarCode1, g.BarCode2, g.BarCode3, g.Catalog1, g.Catalog2,
			        g.Catalog3, g.Name, g.Name2, g.Measure1, g.Measure2, g.Ratio,
			        {param}
			        g.Description,
			        g.Type,
			        g.IsRecipe, g.TaxGroup,
			        g.IsVeryUsed,
			        g.GroupID,
			        g.Deleted,
                    vg.VATValue AS VATPercent
                FROM 
                    (Goods g LEFT JOIN 
                    GoodsGroups gg ON gg.ID = ABS(g.GroupID)) LEFT JOIN
                    VATGroups vg ON vg.ID = g.TaxGroup
                WHERE 1=1
                    AND g.ID > {lastSend}
                    AND gg.Name IN ('{goodsGroupsExport}')";

                return GlobalData.WHPro.dbApp.ExecuteDataset(query).Tables[0];
            }
        }

        /// <summary>
        /// Method used to get the last sent ID
        /// </summary>
        /// <returns>Returns the last sent ID</returns>
        private string LastSendID()
        {
            string key = ("UC_CC_LastGoodID_" + _webaddress).Replace("'", "''"); // naming convention
            string value = GlobalData.WHPro.dbApp.ExecuteScalar($"SELECT Value FROM Configuration WHERE [Key] = '{key}'") as string;

            if (string.IsNullOrEmpty(value))
            {
                GlobalData.WHPro.dbApp.ExecuteScalar($"INSERT INTO Configuration ([Key],[Value],[UserID]) VALUES('{key}', '1', {GlobalData.WHPro.activeUser.ID})");
                return "1";
            }

            return value;
        }

        /// <summary>
        /// Saves the the new ID that was last markup
        /// </summary>
        internal void SaveLastSentID()
        {
            string webAddressKey = ("UC_CC_LastGoodID_" + _webaddress).Replace("'", "''"); // naming convention

            if (!string.IsNullOrEmpty(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Value FROM Configuration WHERE [Key] = '" + webAddressKey + "'") as string))
            {
                DataTable dt = GlobalData.WHPro.dbApp.ExecuteDataset($"SELECT MAX(ID) AS MaxID FROM Goods").Tables[0];
                string lastId = dt.Rows[0].ItemArray[0].ToString();
                GlobalData.WHPro.dbApp.ExecuteScalar($"UPDATE Configuration SET [Value] = '{lastId}' WHERE [Key] = '{webAddressKey}'");
            }
        }

        /// <summary>
        /// Method used to check when is last sync happend between the current system and 
        /// </summary>
        internal double GetLastSyncDate()
        {
            string name = ("UC_CC_LastSync_" + _webaddress).Replace("'", "''"); // naming convention
            string lastSync = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Value FROM Configuration WHERE [Key] = '" + name + "'") as string;

            if (!string.IsNullOrEmpty(lastSync))
            {
                var dateString = DateTime.Parse(lastSync);
                var origin = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
                var dt = (dateString.ToUniversalTime() - origin);

                return dt.TotalSeconds;
            }

            var beginOfTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

            return (DateTime.Now.Date.ToUniversalTime() - beginOfTime).TotalSeconds;
        }

        /// <summary>
        /// Method used to save the current date and time as a last start time
        /// </summary>
        internal void SaveLastSyncDate()
        {
            string name = ("UC_CC_LastSync_" + _webaddress).Replace("'", "''"); // naming convention
            string lastSync = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Value FROM Configuration WHERE [Key] = '" + name + "'") as string;

            if (string.IsNullOrEmpty(lastSync))
            {
                GlobalData.WHPro.dbApp.ExecuteScalar(
                    string.Format(
                        $@"INSERT INTO Configuration ([Key],[Value],[UserID]) VALUES ('{name}','{DateTime.Now}',{GlobalData.WHPro.activeUser.ID})"));
            }
            else
            {
                GlobalData.WHPro.dbApp.ExecuteScalar(
                    string.Format(
                        $@"UPDATE Configuration SET [Value] = '{DateTime.Now}' WHERE [Key] = '{name}'"));
            }
        }

        /// <summary>
        /// Method used to return the fields we need to export and to format as string
        /// depending on the databse type
        /// </summary>
        /// <param name="dbType">Current database type</param>
        /// <returns>Returns required fields from Goods to export, formated as string</returns>
        private string FormatedValues(Database.DatabaseTypes dbType)
        {
            string result = string.Empty;
            switch (dbType)
            {
                case Database.DatabaseTypes.INTERNAL:
                    result += @" Format(g.PriceIn, ""0.00"") AS PriceIn, ";
                    result += @" Format(g.PriceOut1, ""0.00"") AS PriceOut1, ";
                    result += @" Format(g.PriceOut2, ""0.00"") AS PriceOut2, ";
                    result += @" Format(g.PriceOut3, ""0.00"") AS PriceOut3, ";
                    result += @" Format(g.PriceOut4, ""0.00"") AS PriceOut4, ";
                    result += @" Format(g.PriceOut5, ""0.00"") AS PriceOut5, ";
                    result += @" Format(g.PriceOut6, ""0.00"") AS PriceOut6, ";
                    result += @" Format(g.PriceOut7, ""0.00"") AS PriceOut7, ";
                    result += @" Format(g.PriceOut8, ""0.00"") AS PriceOut8, ";
                    result += @" Format(g.PriceOut9, ""0.00"") AS PriceOut9, ";
                    result += @" Format(g.PriceOut10, ""0.00"") AS PriceOut10, ";
                    result += @" Format(g.MinQtty, ""0.00"") AS MinQtty, ";
                    result += @" Format(g.NormalQtty, ""0.000"") As NormalQtty, ";
                    break;
                case Database.DatabaseTypes.MSSQL:
                    result += @" Cast(g.PriceIn as decimal(11, 2)) AS PriceIn, ";
                    result += @" Cast(g.PriceOut1 as decimal(11, 2)) AS PriceOut1, ";
                    result += @" Cast(g.PriceOut2 as decimal(11, 2)) AS PriceOut2, ";
                    result += @" Cast(g.PriceOut3 as decimal(11, 2)) AS PriceOut3, ";
                    result += @" Cast(g.PriceOut4 as decimal(11, 2)) AS PriceOut4, ";
                    result += @" Cast(g.PriceOut5 as decimal(11, 2)) AS PriceOut5, ";
                    result += @" Cast(g.PriceOut6 as decimal(11, 2)) AS PriceOut6, ";
                    result += @" Cast(g.PriceOut7 as decimal(11, 2)) AS PriceOut7, ";
                    result += @" Cast(g.PriceOut8 as decimal(11, 2)) AS PriceOut8, ";
                    result += @" Cast(g.PriceOut9 as decimal(11, 2)) AS PriceOut9, ";
                    result += @" Cast(g.PriceOut10 as decimal(11, 2)) AS PriceOut10, ";
                    result += @" Cast(g.MinQtty as decimal(11, 2)) AS MinQtty, ";
                    result += @" Cast(g.NormalQtty as decimal(11, 3)) AS NormalQtty, ";
                    break;
                case Database.DatabaseTypes.MySQL:
                    result += @" Format(g.PriceIn, 2) AS PriceIn, ";
                    result += @" Format(g.PriceOut1, 2) AS PriceOut1, ";
                    result += @" Format(g.PriceOut2, 2) AS PriceOut2, ";
                    result += @" Format(g.PriceOut3, 2) AS PriceOut3, ";
                    result += @" Format(g.PriceOut4, 2) AS PriceOut4, ";
                    result += @" Format(g.PriceOut5, 2) AS PriceOut5, ";
                    result += @" Format(g.PriceOut6, 2) AS PriceOut6, ";
                    result += @" Format(g.PriceOut7, 2) AS PriceOut7, ";
                    result += @" Format(g.PriceOut8, 2) AS PriceOut8, ";
                    result += @" Format(g.PriceOut9, 2) AS PriceOut9, ";
                    result += @" Format(g.PriceOut10, 2) AS PriceOut10, ";
                    result += @" Format(g.MinQtty, 2) AS MinQtty, ";
                    result += @" Format(g.NormalQtty, 3) As NormalQtty, ";
                    break;
            }

            return result;
        }

        /// <summary>
        /// Method used to calculate the total quantity of the specified product by ID
        /// </summary>
        /// <param name="goodID">ID of the product</param>
        /// <returns>Returns the total quantity of the product</returns>
        internal double GetTotalQuantityByGoodID(int goodID)
        {
            return (double)GlobalData.WHPro.dbApp.ExecuteScalar($@"SELECT 
                    ISNULL(SUM(Qtty),0) as TotalQtty
                FROM 
                    Store s LEFT JOIN 
                    Objects obj ON s.ObjectId = obj.ID LEFT JOIN   
                    ObjectsGroups og ON obj.GroupID = og.ID
                WHERE 1=1
                    AND s.GoodID = {goodID}");
        }

        /// <summary>
        /// Method used to save messages in the clien's application log
        /// </summary>    
        internal void SaveMessageInApplicationLog()
        {
            string log = "Синхронизация със стоки от CloudCart " + DateTime.Now.ToString();
            GlobalData.WHPro.dbApp.ApplicationLog(log, GlobalData.WHPro.activeUser.ID);
        }

        /// <summary>
        /// Method used to add a note to a specific operation from Operations table
        /// </summary>
        /// <param name="operType">Operation type of the specific operation</param>
        /// <param name="docNumber">Document number of the specific operation</param>
        /// <param name="docNote">Document note based on Cloud Cart's order</param>
        internal void SetOperationNote(TOperType operType, int docNumber, string docNote)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery($"UPDATE Operations SET Note ='{docNote?.Replace("'", "''")}' WHERE OperType = {(int)operType} AND Acct = {docNumber}");
        }

        /// <summary>
        /// Gets the goods group id by name from the nomenclature in database,
        /// if not found in the current dtGoodsGroups DataTable
        /// </summary>
        /// <param name="dtGoodsGroups">The database of goods groups</param>
        /// <param name="goodGroups">The product's  full name</param>
        /// <returns></returns>
        internal int GetGoodGroupID(ref DataTable dtGoodsGroups, string[] goodGroups, int codeLength, string code = null)
        {
            int result = 0;
            List<string> listsGoodGroups = new List<string>(goodGroups);
            GlobalData.WHPro.groups.GroupTable = "Goods";
            GlobalData.WHPro.groups.Load();
            DataRow[] row = new DataRow[0];
            string codeQuery = string.Empty;
            string lenFunction = string.Empty;
            bool isMySql = false;
            string groupName = goodGroups[0]?.Replace("'", "''");
            DataRow dataRow = dtGoodsGroups.NewRow();
            row = dtGoodsGroups.Select($@"  Name = '{groupName}' 
                                                            AND Code LIKE '{code}%' 
                                                            AND LEN(Code) = {codeLength}");

            if (GlobalData.WHPro.dbApp.DatabaseType == Database.DatabaseTypes.MySQL)
            {
                lenFunction = $@"LENGTH";
                isMySql = true;
            }
            else
            {
                lenFunction = $@"LEN";
            }


            if (row.Length != 0)
            {
                listsGoodGroups.RemoveAt(0);
                code = row[0]["Code"].ToString();

                if (listsGoodGroups.Count > 0)
                {
                    result = GetGoodGroupID(ref dtGoodsGroups, listsGoodGroups.ToArray(), codeLength + 3, code);
                }
                else
                {
                    result = (int)row[0]["ID"];
                }
            }
            else
            {
                if (code == null)
                    code = string.Empty;
                codeQuery = GlobalData.WHPro.dbApp.ExecuteScalar($@"   
                                    SELECT	MAX([Code]) 
                                    FROM	[GoodsGroups] 
                                    WHERE	{lenFunction}([Code]) = {codeLength}
                                    AND     [Code] LIKE '{code}%'").ToString();
                code = $"{code}{IncrementCode(codeQuery)}";

                if (isMySql)
                {
                    GlobalData.WHPro.dbApp.ExecuteNonQuery($@"
                            INSERT INTO     [GoodsGroups] ([Name],[Code])
                            VALUES          ('{groupName}','{code}')
                            ");

                    result = Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar(@"
                            SELECT  LAST_INSERT_ID()
                            FROM    [GoodsGroups]
                            LIMIT   1"));
                }
                else if (GlobalData.WHPro.dbApp.DatabaseType == Database.DatabaseTypes.INTERNAL)
                {
                    GlobalData.WHPro.dbApp.ExecuteNonQuery($@"
                        INSERT INTO     [GoodsGroups] ([Name],[Code])
                        VALUES          ('{groupName}','{code}')
                        ");

                    result = (int)GlobalData.WHPro.dbApp.ExecuteScalar(@"
                        SELECT @@Identity");
                }
                else
                {
                    GlobalData.WHPro.dbApp.ExecuteNonQuery($@"
                        INSERT INTO     [GoodsGroups] ([Name],[Code])
                        VALUES          ('{groupName}','{code}')
                        ");

                    result = Convert.ToInt32(GlobalData.WHPro.dbApp.ExecuteScalar("SELECT MAX(ID) FROM GoodsGroups"));
                }

                dataRow["Name"] = goodGroups[0];
                dataRow["Code"] = code;
                dataRow["ID"] = result;
                dtGoodsGroups.Rows.Add(dataRow);
                dtGoodsGroups.AcceptChanges();

                listsGoodGroups.RemoveAt(0);
                if (listsGoodGroups.Count > 0)
                    result = GetGoodGroupID(ref dtGoodsGroups, listsGoodGroups.ToArray(), codeLength + 3, code);
            }

            return result;
        }

        /// <summary>
        /// Method used to increment the code for the new goods group
        /// </summary>
        /// <param name="code">Current highest code from GoodsGroups</param>
        /// <returns>Returns the incremented code</returns>
        private string IncrementCode(string code)
        {
            if (string.IsNullOrEmpty(code))
                return "AAA";

            string lastTripleDigit = code.Substring(code.Length - 3, 3);
            if (code.Length < 3)
                return "AAA";

            System.Text.StringBuilder incrementCode = new System.Text.StringBuilder();

            if (lastTripleDigit[2] == 'Z')
            {
                if (lastTripleDigit[1] == 'Z')
                {
                    incrementCode.Append((char)(lastTripleDigit[0] + 1));
                    incrementCode.Append("AA");
                }
                else
                {
                    incrementCode.Append(lastTripleDigit[0]);
                    incrementCode.Append((char)(lastTripleDigit[1] + 1));
                    incrementCode.Append('A');
                }
            }
            else
            {
                incrementCode.Append(lastTripleDigit[0]);
                incrementCode.Append(lastTripleDigit[1]);
                incrementCode.Append((char)(lastTripleDigit[2] + 1));
            }

            return incrementCode.ToString();
        }
    }
}
