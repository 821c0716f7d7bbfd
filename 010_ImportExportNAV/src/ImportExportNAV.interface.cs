/*
 * Implements both exchange directions against the warehouse database. SendDataToERP reads the INI
 * settings, queries clients, articles, stock levels and sales, and writes each set with
 * WriteListObject as a semicolon-separated CSV file in the IN folder. It then archives that folder
 * to a zip and, in FTP mode, uploads and deletes the files. GetDataFromERP reloads the INI
 * settings, pulls remote files into OUT, parses the order CSV files there and turns consecutive
 * rows with one order number into saved order documents. Both directions share filesList, iniInfo,
 * the folder paths and the stock and ratio caches.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO.Compression;
using System.Text;
using System.Windows.Forms;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;

namespace ImportExportNAV
{
    public partial class ImportExportNAV : DeviceServer
    {
        /// <summary>
        /// Created on the first PopulateINI call and kept for the server's life, so values from
        /// earlier INI files stay until a later file overrides them.
        /// </summary>
        public ImportExportNAV.IniInfo iniInfo;

        /// <summary>
        /// Polls up to 1000 times at 10 ms, about 10 s plus message pumping, and returns as soon as
        /// zipIsWorking is false. On timeout it only logs a TimeoutException and returns, so the
        /// caller goes on regardless. If the flag was never set, the first poll returns.
        /// </summary>
        private void WaitForZip()
        {
            for (int i = 0; i < 1000; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
                if (!zipIsWorking)
                {
                    return;
                }
            }

            Logger.RegisterMessage(this, new TimeoutException("Creating ZIP timeout!"));
        }

        /// <param name="folderToArchive">In / Out</param>
        private void MakeArchive(string folderToArchive)
        {
            String ext_file = "";
            using (Zip.ZipFile zip = new Zip.ZipFile())
            {
                // zip_SaveProgress sets zipIsWorking while saving and clears it on completion,
                // which WaitForZip waits for after the using block.
                zip.SaveProgress += new EventHandler<Zip.SaveProgressEventArgs>(zip_SaveProgress);
                foreach (string file in Directory.GetFiles(Path.Combine(GlobalExchangeFolder, folderToArchive)))
                {
                    ext_file = Path.GetFileName(file);
                    zip.AddFile(Path.Combine(GlobalExchangeFolder, folderToArchive, ext_file)).FileName = ext_file;
                }
                if (!Directory.Exists(Path.Combine(GlobalExchangeFolder, ArchiveDirectory, folderToArchive)))
                {
                    Directory.CreateDirectory(Path.Combine(GlobalExchangeFolder, ArchiveDirectory, folderToArchive));
                }
                if (zip.Count > 0)
                {
                    zip.Save(Path.Combine(GlobalExchangeFolder, ArchiveDirectory, folderToArchive, DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".zip"));
                }
            }
            WaitForZip();
        }

        private void SendDataToERP()
        {
            // The stock and ratio caches are dropped on every send so that quantities and ratios
            // are re-read.
            dsStock = null;
            dsRatio = null;
            // filesList collects the paths written below, for FTPUpload.
            filesList = new List<string>();
            // Must run first: it creates iniInfo, which DistributorNo reads in each Select method,
            // and it may replace the FTP settings that FTPUpload uses.
            PopulateINI();

            this.SelectClients();
            this.SelectArticles();
            this.SelectStocks();
            this.SelectSales();

            // Runs even when some or all Select methods wrote nothing; in that case only the
            // archive step has work.
            this.FTPUpload();
            ServerActiveState = ServerActiveState.Default;
        }

        /// <summary>
        /// Exports every partner in the configured partner groups as one CSV row. The group list
        /// loses its first and last character before going into the IN clause, so a list such as
        /// ,3,5, becomes 3,5; Substring needs at least two characters. With no matching partners,
        /// the method returns without writing a file.
        /// </summary>
        private void SelectClients()
        {
            string partnerGroupsList = PartnersGroupsIDList.Substring(1, PartnersGroupsIDList.Length - 2);

            Clients clients = new Clients();
            string distributorNo = this.DistributorNo();

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Code, Company as [Company2], Address2, City2, Bulstat" +
                          " FROM partners WHERE GroupID IN (" + partnerGroupsList + ")", "partners");

            if (ds.Tables[0].Rows.Count < 1)
            {
                return;
            }

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                Client client = new Client();
                client.DisctributorNo = distributorNo;
                // ContactNo is the partner's value in the configured PartnerIDField, fetched with
                // one query per partner. Semicolons in name, city and address become spaces so
                // they cannot add CSV fields.
                client.ContactNo = this.GetPartnerCode(Convert.ToInt32(dr["ID"]));
                client.Name = dr["Company2"].ToString().Replace(';', ' ');
                client.Settlement = dr["City2"].ToString().Replace(';', ' ');
                client.Address = dr["Address2"].ToString().Replace(';', ' ');
                client.EIKBULSTAT = dr["Bulstat"].ToString();
                // GPS1, GPS2 and Seasonal are left null and come out as empty fields.
                client.Description = "";
                client.CrossReferenceNo = "";

                clients.Add(client);
            }

            WriteListObject(clients);
        }

        /// <summary>
        /// Exports the goods of the configured goods groups, taking the item number from the column
        /// named by GoodsIDField. Every article is written with measure PCS and distributor
        /// quantity 1, whatever Measure1 and Ratio hold.
        /// </summary>
        private void SelectArticles()
        {
            string goodsGroupsList = GoodsGroupsIDList.Substring(1, GoodsGroupsIDList.Length - 2);

            Articles articles = new Articles();
            string distributorNo = this.DistributorNo();

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Goods." + GoodsIDField + " AS Code, Name, " +
                          "Measure1, Barcode1, Ratio FROM goods WHERE GroupID IN (" + goodsGroupsList + ")", "goods");

            if (ds.Tables[0].Rows.Count < 1)
            {
                return;
            }

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                Article article = new Article();
                article.DistributorNo = distributorNo;
                article.ItemNo = dr["Code"].ToString();
                article.Name = dr["Name"].ToString();
                article.Barcode = dr["Barcode1"].ToString();
                article.Measure = "PCS";

                article.QtyDistributor = "1";

                articles.Add(article);
            }

            WriteListObject(articles);
        }

        /// <summary>
        /// Writes one stock row per good in the goods groups, dated today as dd.MM.yy, with the
        /// item code used for both the distributor and the ERP item number. The quantity is the
        /// good's summed store quantity divided by its ratio and rounded to a whole number: 10 with
        /// ratio 0.25 gives 40, and 7 with ratio 1 gives 7. Goods with no store rows get 0.
        /// </summary>
        private void SelectStocks()
        {
            string goodsGroupsList = GoodsGroupsIDList.Substring(1, GoodsGroupsIDList.Length - 2);

            Stocks stocks = new Stocks();
            string distributorNo = this.DistributorNo();

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Goods." + GoodsIDField + " AS Code, Name, " +
                          "Measure1, Ratio FROM goods WHERE GroupID IN (" + goodsGroupsList + ")", "goods");

            if (ds.Tables[0].Rows.Count < 1)
            {
                return;
            }

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                Stock stock = new Stock();
                stock.DistributorNo = distributorNo;
                stock.Date = DateTime.Now.ToString("dd.MM.yy");
                stock.ItemNoDistr = "";
                stock.ItemNoDistr = stock.ItemNoNAV = dr["Code"].ToString();
                stock.Quantity = (this.GetQtty(dr["ID"].ToString()) / this.GetRatio(dr["ID"].ToString())).ToString("0");

                stocks.Add(stock);
            }

            WriteListObject(stocks);
        }

        /// <summary>
        /// On first use in a run, loads one row per good holding its total Qtty across objects in
        /// the selected object groups; the sum is aliased ItemID. The object list is wrapped as (0
        /// + list + 0), so ,3,5, gives (0,3,5,0). A good with no row, or whose sum cannot be
        /// converted (such as NULL), yields 0.
        /// </summary>
        private double GetQtty(String id)
        {
            double qtty = 0;
            if (dsStock == null)
            {
                dsStock = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT SUM(Qtty) AS ItemID, GoodID FROM Store " +
                                    "WHERE ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + ObjectsGroupsIDList + "0)) GROUP BY GoodID");
            }
            if (dsStock.Tables[0].Rows.Count > 0)
            {
                DataRow[] rows = dsStock.Tables[0].Select("GoodID = " + id);
                if (rows.Length == 0) return qtty;
                try
                {
                    qtty = Convert.ToDouble(rows[0]["ItemID"]);
                }
                catch { }
            }
            return qtty;
        }

        /// <summary>
        /// Exports sale lines of the selected operation types for goods in the selected groups, one
        /// CSV row per operation, ordered by date, document and ID. In automatic mode (BoolOption1)
        /// it selects operations whose UserRealTime lies after the stored UCNAV mark and up to now,
        /// then moves the mark forward. Otherwise it uses the StartDate to EndDate range and leaves
        /// the mark alone.
        /// </summary>
        private void SelectSales()
        {
            string goodGroupsList = GoodsGroupsIDList.Substring(1, GoodsGroupsIDList.Length - 2);

            Sales sales = new Sales();
            string distributorNo = this.DistributorNo();

            // Line numbers restart at 1 whenever the document number changes. This relies on rows
            // of one document being adjacent in the result, ordered by date and then document.
            int lineNo = 0;
            String prevDocument = "0";

            String oplist = "2, 16";
            // BoolOption0 adds operation type 11 to the exported types 2 and 16.
            if(BoolOption0) oplist = "2, 16, 11";

            GlobalData.WHPro.objects.Find(1);
            GlobalData.WHPro.objects.Find(ServerObject, false);
            var wanted_object = GlobalData.WHPro.objects.Object;

            String unixTimeFromDT = DateTime.Now.ToString("yyyy-MM-dd");
            String unixTimeToDT = DateTime.Now.ToString("yyyy-MM-dd");

            // UCNAV in Configuration holds the upper time bound of the last automatic export. When
            // it is missing, the lower bound falls back to the earliest date of type 2 operations,
            // or to now if there are none. A row holding the current time is then inserted.
            Object ucCountDT = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Value FROM Configuration WHERE [Key] = 'UCNAV'");

            if (ucCountDT == null)
            {
                ucCountDT = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Min(Date) FROM operations WHERE OperType = 2");

                if (ucCountDT == null) ucCountDT = DateTime.Now;
                unixTimeToDT = Convert.ToDateTime(ucCountDT).ToString("yyyy-MM-dd HH:mm:ss");

                GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES ('UCNAV','" + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "', 1)");
            }
            else
            {
                unixTimeToDT = Convert.ToDateTime(ucCountDT).ToString("yyyy-MM-dd HH:mm:ss");
            }

            // Captured before the query, so an operation stamped after this moment is excluded now
            // and falls inside the next run's window instead.
            String newMarkDT = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

            DataSet ds;
            if (BoolOption1)
            {
                // TotalRows counts all operations sharing the document number and type, regardless
                // of the group, object and time filters.
                ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT a.ID AS ID, b.ID AS PartnerCode, a.Acct AS " +
                              "DocumentNumber, a.Date AS DocumentDate, (SELECT Count(*) FROM operations x WHERE x.Acct = a.Acct AND x.OperType = a.OperType) AS " +
                              "TotalRows, c." + GoodsIDField + " AS ArticleCode, a.Qtty AS Quantity, " +
                              "a.Note AS OrderNumber, (a.PriceOut*a.Qtty) AS Amount, c.Ratio, a.goodid FROM operations a, " +
                              "partners b, goods c WHERE a.OperType IN (" + oplist + ") " +
                              "AND a.PartnerID = b.ID AND a.GoodID = c.ID AND c.GroupID IN (" + goodGroupsList + ") and a.[UserRealTime] > '" + unixTimeToDT + "' AND a.[UserRealTime] <= '" + newMarkDT + "' AND a.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + ObjectsGroupsIDList + "0))  ORDER BY a.Date Asc, a.Acct Asc, a.ID Asc");
            }
            else
            {
                unixTimeFromDT = EndDate.ToString("yyyy-MM-dd");

                ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT a.ID AS ID, b.ID AS PartnerCode, a.Acct AS " +
                              "DocumentNumber, a.Date AS DocumentDate, (SELECT Count(*) FROM operations x WHERE x.Acct = a.Acct AND x.OperType = a.OperType) AS " +
                              "TotalRows, c." + GoodsIDField + " AS ArticleCode, a.Qtty AS Quantity, " +
                              "a.Note AS OrderNumber, (a.PriceOut*a.Qtty) AS Amount, c.Ratio, a.goodid FROM operations a, " +
                              "partners b, goods c WHERE a.OperType IN (" + oplist + ") " +
                              "AND a.PartnerID = b.ID AND a.GoodID = c.ID AND c.GroupID IN (" + goodGroupsList + ") and a.Date BETWEEN '" + StartDate.ToString("yyyy-MM-dd") +
                              "' AND '" + EndDate.ToString("yyyy-MM-dd") + "' AND a.ObjectID IN (SELECT Id FROM Objects WHERE GroupID IN (0" + ObjectsGroupsIDList + "0))  ORDER BY a.Date Asc, a.Acct Asc, a.ID Asc");
            }

            // With no rows the method returns before the mark update, so in automatic mode the
            // next run starts from the same mark again.
            if (ds.Tables[0].Rows.Count < 1)
            {
                return;
            }

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                Sale sale = new Sale();

                sale.DistributorNo = distributorNo;
                sale.ContactNoDistr = this.GetPartnerCode(Convert.ToInt32(dr["PartnerCode"]));
                sale.ContactNoNAV = "";
                sale.DocumentNo = dr["DocumentNumber"].ToString();
                // Example: rows for documents 10, 10 and 11 get line numbers 1, 2 and 1.
                if (prevDocument != sale.DocumentNo)
                {
                    lineNo = 1;
                    prevDocument = sale.DocumentNo;
                }
                else
                {
                    lineNo++;
                }
                sale.ActualShipmentDate = DateTime.Parse(dr["DocumentDate"].ToString()).ToString("dd.MM.yy");
                sale.LineTotal = dr["TotalRows"].ToString();
                sale.LineNo = lineNo.ToString("0");
                sale.ItemNoDistr = dr["ArticleCode"].ToString();
                sale.ItemNoNAV = "";
                // The quantity is divided by GetRatio, which is at most 1: 3 with ratio 0.5 gives
                // 6.
                sale.Quantity = (Convert.ToDouble(dr["Quantity"].ToString()) / this.GetRatio(dr["goodid"].ToString())).ToString("0");
                sale.Amount = dr["Amount"].ToString();
                sale.Status = "";
                sale.ImportedOn = "";
                sale.ImportedFileName = "";
                sale.ForOrderNo = "";
                try
                {
                    // A note such as abc;NAVOrder 123 yields ForOrderNo 123; if several parts
                    // contain the marker, the last one wins.
                    string[] noteList = dr["OrderNumber"].ToString().Split(new char[] { ';' });

                    for (int i = 0; i < noteList.Length; i++)
                    {
                        if (noteList[i].Contains("NAVOrder"))
                        {
                            sale.ForOrderNo = noteList[i].Replace("NAVOrder", "").Trim();
                        }
                    }
                }
                catch (Exception ex)
                {
                }

                sales.Add(sale);
            }

            this.WriteListObject(sales);

            // The mark advances only after the file is written, to the time taken before the
            // query, so later operations are picked up on the next run.
            unixTimeFromDT = newMarkDT;
            // Only automatic mode stores the mark; in date-range mode, repeated runs export the
            // same range again.
            if (BoolOption1)
            {
                GlobalData.WHPro.dbApp.ExecuteNonQuery("UPDATE Configuration SET [Value] = '" + unixTimeFromDT + "' WHERE [Key] = 'UCNAV'");
            }
        }

        #region "Write in files"
        private string folderToWrite;
        private string folderToWatch;

        private string sequenceNumber;

        /// <summary>
        /// Writes one list to a new CSV file in folderToWrite, named
        /// &lt;letter&gt;I&lt;yyyyMMdd&gt;_NN.csv, where the letter is C, A, S or N for clients,
        /// articles, sales and stocks. NN comes from the NAVSequenceNumber property, stored as
        /// yyyyMMdd_NN. It restarts at 1 on a new day and is shared by all four types, so on a
        /// fresh day one send writes CI…_01, AI…_02, NI…_03 and SI…_04.
        /// </summary>
        private void WriteListObject(IList obj)
        {
            string type = obj.GetType().Name;
            switch (type)
            {
                case "Clients":
                    type = "C";
                    break;
                case "Articles":
                    type = "A";
                    break;
                case "Sales":
                    type = "S";
                    break;
                case "Stocks":
                    type = "N";
                    break;
            }

            string fileToWrite = Path.Combine(folderToWrite, type + "I" + DateTime.Now.ToString("yyyyMMdd"));
            string ext = ".csv";
            string path = "";
            string oldnumber = GlobalData.GetApplicationProperty("NAVSequenceNumber", DateTime.Now.ToString("yyyyMMdd") + "_00");
            string oldnumberdate = oldnumber.Split(new char[] { '_' })[0];
            int filenum = Convert.ToInt32(oldnumber.Split(new char[] { '_' })[1]);
            if (oldnumberdate != DateTime.Now.ToString("yyyyMMdd")) filenum = 0;
            filenum++;

            // Starting from the stored number plus one, the first free name up to _99 is taken.
            // With _04 stored and _05 already on disk, _05 is skipped and _06 is used. If no name
            // below 100 is free, fileToWrite keeps its base name with no number or extension.
            for (int i = filenum; i < 100; i++)
            {
                path = fileToWrite + "_" + i.ToString("00") + ext;
                if (!File.Exists(path))
                {
                    fileToWrite = path;
                    filenum = i;
                    break;
                }
            }

            GlobalData.UpdateProperty("NAVSequenceNumber", DateTime.Now.ToString("yyyyMMdd") + "_" + filenum.ToString("00"));

            // The file is overwritten if it exists and is written in code page 1251; null fields
            // appear as nothing between the semicolons.
            TextWriter writer = new StreamWriter(fileToWrite, false, Encoding.GetEncoding(1251));

            // The type name is read again because type now holds the one-letter code.
            type = obj.GetType().Name;

            switch (type)
            {
                case "Clients":
                    for (int i = 0; i < ((List<Client>)obj).Count; i++)
                    {
                        Client client = ((List<Client>)obj)[i];

                        writer.WriteLine(String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10}", client.DisctributorNo, client.ContactNo,
                                                        client.Name, client.Settlement, client.Address, client.EIKBULSTAT, client.GPS1,
                                                        client.GPS2, client.Seasonal, client.Description, client.CrossReferenceNo));
                    }
                    break;

                case "Articles":
                    for (int i = 0; i < ((List<Article>)obj).Count; i++)
                    {
                        Article article = ((List<Article>)obj)[i];
                        writer.WriteLine(String.Format("{0};{1};{2};{3};{4};{5}", article.DistributorNo, article.ItemNo, article.Barcode,
                                                        article.Name, article.Measure, article.QtyDistributor));
                    }
                    break;

                case "Sales":
                    for (int i = 0; i < ((List<Sale>)obj).Count; i++)
                    {
                        Sale sale = ((List<Sale>)obj)[i];

                        writer.WriteLine(String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11};{12};{13};{14}", sale.DistributorNo,
                            sale.ContactNoDistr, sale.ContactNoNAV, sale.DocumentNo, sale.ActualShipmentDate, sale.LineTotal, sale.LineNo, 
                            sale.ItemNoDistr, sale.ItemNoNAV, sale.Quantity, sale.Amount, sale.Status, sale.ImportedOn, sale.ImportedFileName,
                            sale.ForOrderNo));
                    }
                    break;

                case "Stocks":
                    for (int i = 0; i < ((List<Stock>)obj).Count; i++)
                    {
                        Stock sale = ((List<Stock>)obj)[i];

                        writer.WriteLine(String.Format("{0};{1};{2};{3};{4}", sale.DistributorNo,
                            sale.Date, sale.ItemNoNAV, sale.ItemNoDistr, sale.Quantity));
                    }
                    break;
            }

            writer.Flush();
            writer.Close();
            writer.Dispose();

            // Only files actually written are added, so FTPUpload sends just this run's output.
            filesList.Add(fileToWrite);
        }

        #endregion

        /// <summary>
        /// Archives the whole IN folder first, so the zip holds this run's files and any left over
        /// from earlier runs. In FTP mode it then uploads each file of filesList to the remote in
        /// folder and deletes the local copy after its upload. In global exchange mode, or when
        /// CheckFTP fails, the files stay in IN for the next archive.
        /// </summary>
        private void FTPUpload()
        {
            this.MakeArchive("IN");
            if (this.Interface == Interfaces.FTPClient)
            {
                if (this.CheckFTP())
                {
                    ftp.ChangeDir("/" + UserLogin + "/in");
                    foreach (string file in filesList)
                    {
                        Application.DoEvents();
                        string remoteName = Path.GetFileName(file);

                        ftp.Upload(file);
                        File.Delete(file);
                    }
                }
            }
        }

        /// <summary>
        /// Reads every .ini file in folderToWatch line by line, until end of file or the first
        /// empty line; line starts as a single space only so the loop is entered. Section headers
        /// are skipped, and each key is matched by substring in a fixed order, taking the text
        /// after the first =. After each file, the FTP address, port, login and password are copied
        /// from iniInfo, so with several files the last one read decides.
        /// </summary>
        public void PopulateINI()
        {
            if (iniInfo == null) iniInfo = new ImportExportNAV.IniInfo();

            if (Directory.Exists(folderToWatch))
            {
                foreach (string file in Directory.GetFiles(folderToWatch, "*.ini"))
                {
                    using (TextReader reader = new StreamReader(file))
                    {
                        String line = " ";
                        while (!String.IsNullOrEmpty(line))
                        {
                            line = reader.ReadLine();
                            if (line != null && !line.Contains("[Connection]") && !line.Contains("[Distributor]") && !line.Contains("[Items]"))
                            {
                                if (line.Contains("Server="))
                                {
                                    iniInfo.Server = line.Substring(line.IndexOf('=') + 1);
                                }
                                else if (line.Contains("Port="))
                                {
                                    iniInfo.Port = line.Substring(line.IndexOf('=') + 1);
                                }
                                else if (line.Contains("User="))
                                {
                                    iniInfo.User = line.Substring(line.IndexOf('=') + 1);
                                }
                                else if (line.Contains("Password="))
                                {
                                    iniInfo.Password = line.Substring(line.IndexOf('=') + 1);
                                }
                                else if (line.Contains("Distributor No.="))
                                {
                                    iniInfo.DistributorNo = line.Substring(line.IndexOf('=') + 1);
                                }
                                else if (line.Contains("Item"))
                                {
                                    // Any other line containing Item is appended to itemCodesList,
                                    // and each call appends its codes again.
                                    iniInfo.itemCodesList.Add(line.Substring(line.IndexOf('=') + 1));
                                }
                            }
                        }

                        FTPServerAddress = iniInfo.Server;
                        FTPServerPort = iniInfo.Port;
                        UserLogin = iniInfo.User;
                        UserPassword = iniInfo.Password;

                    }
                }
            }
        }
    
        /// <summary>
        /// Reads the INI settings before connecting, so the FTP download uses the credentials from
        /// INI files already in OUT; INI files downloaded by this call take effect on the next run.
        /// Returns false only when the FTP pass fails.
        /// </summary>
        private Boolean DataExist()
        {
            PopulateINI();
            if (this.Interface == Interfaces.FTPClient)
            {
                if (!this.PreProcessFTP())
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// The result of DataExist is ignored, so orders already in OUT are parsed even when the
        /// FTP download fails.
        /// </summary>
        private void GetDataFromERP()
        {
            filesList = new List<string>();

            DataExist();
            ParseOrders();
            ServerActiveState = ServerActiveState.Default;
        }

        /// <summary>
        /// Collects rows from every file in folderToWatch matching OO???????????.csv into one list,
        /// skipping each file's first line. A file ends at its first empty line or at the first
        /// exception, for example a line with fewer than 25 fields; rows read before that point are
        /// kept. Rows with an empty distributor item number are skipped. Each file is then renamed
        /// with .old appended, so it no longer matches the pattern, and all rows go to CreateOrders
        /// together.
        /// </summary>
        private void ParseOrders()
        {
            Orders orders = new Orders();

            foreach (String file in Directory.GetFiles(folderToWatch, "OO???????????.csv"))
            {
                bool end = false;

                StreamReader sreader = new StreamReader(file, System.Text.Encoding.GetEncoding(1251));
                String line = "";
                //First Line Doesn Count
                line = sreader.ReadLine();

                while (!end)
                {
                    Application.DoEvents();
                    try
                    {
                        line = sreader.ReadLine();

                        end = string.IsNullOrEmpty(line);
                        if (end) continue;

                        String[] fieldsValues = line.Split(new char[] { ';' });

                        Order order = new Order();

                        order.DistributorNo = fieldsValues[0];
                        order.ContactNoDistr = fieldsValues[1];
                        order.ContactNoNAV = fieldsValues[2];
                        order.Name = fieldsValues[3];
                        order.Settlement = fieldsValues[4];
                        order.Address = fieldsValues[5];
                        order.GPS1 = fieldsValues[6];
                        order.GPS2 = fieldsValues[7];
                        order.EIKBULSTAT = fieldsValues[8];
                        order.CompanyName = fieldsValues[9];
                        order.OrderNo = fieldsValues[10];
                        order.OrderDate = fieldsValues[11];
                        order.RequestedShipmentDate = fieldsValues[12];
                        order.LineTotal = fieldsValues[13];
                        order.LineNo = fieldsValues[14];
                        order.ItemNoDistr = fieldsValues[15];
                        order.ItemNoNAV = fieldsValues[16];
                        if (String.IsNullOrEmpty(order.ItemNoDistr)) continue;
                        order.ItemName = fieldsValues[17];
                        order.QtyDistr = fieldsValues[18];
                        order.Measure = fieldsValues[19];
                        order.Status = fieldsValues[20];
                        order.SalesPersonName = fieldsValues[21];
                        order.SalesPersonPhone = fieldsValues[22];
                        order.ExportedOn = fieldsValues[23];
                        order.ExportedFileName = fieldsValues[24];

                        orders.Add(order);
                    }
                    catch (Exception ex)
                    {
                        end = true;
                    }
                }

                sreader.Close();
                // If a file with the .old name already exists, File.Move throws and the run ends
                // in the timer's error handler.
                File.Move(file, file + ".old");
            }

            CreateOrders(orders);
        }

        /// <summary>
        /// Groups consecutive rows by OrderNo. A new number saves the document built so far and
        /// opens another for the partner found by ContactNoDistr and for ServerObject, dated by
        /// RequestedShipmentDate and noted with the order number. Rows of one order separated by
        /// another order therefore give two documents. The last open document is saved after the
        /// loop; an empty list saves nothing.
        /// </summary>
        private void CreateOrders(Orders orders)
        {
            String prevOrderNo = "0";
            OrderOperation opeartion = null;

            GlobalData.WHPro.objects.Find(1);

            foreach (Order order in orders)
            {
                Application.DoEvents();
                if (prevOrderNo != order.OrderNo)
                {
                    if (opeartion != null)
                    {
                        opeartion.Save();
                    }

                    prevOrderNo = order.OrderNo;
                    GlobalData.WHPro.partners.Find(this.GetPartnerID(order.ContactNoDistr));
                    GlobalData.WHPro.objects.Find(this.ServerObject, false);
                    opeartion = new OrderOperation(GlobalData.WHPro);
                    opeartion.Init(GlobalData.WHPro.partners.Partner, GlobalData.WHPro.objects.Object);

                    opeartion.DocDate = DateTime.Parse(order.RequestedShipmentDate);
                    opeartion.Note = order.OrderNo;
                }

                if (opeartion != null)
                {
                    // The quantity is scaled by the good's Ratio when goods.Find returns 0 for the
                    // code, and by 1 otherwise: 3 with Ratio 0.5 adds 1.5.
                    double ratio = 1;
                    if (GlobalData.WHPro.goods.Find(order.ItemNoDistr, false) == 0)
                    {
                        ratio = GlobalData.WHPro.goods.Good.Ratio;
                    }
                    opeartion.AddByCode(order.ItemNoDistr, Convert.ToDouble(order.QtyDistr) * ratio);
                }
            }

            if (opeartion != null)
            {
                opeartion.Save();
            }
        }

        /// <summary>
        /// Prefers the INI value. Otherwise it takes the registration row whose company equals this
        /// server's name, and failing that the row with IsDefault = -1. At least one such
        /// registration row must exist, or Rows[0] throws.
        /// </summary>
        private string DistributorNo()
        {
            if (!String.IsNullOrEmpty(iniInfo.DistributorNo)) return iniInfo.DistributorNo;

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID AS Wanted, Code FROM registration WHERE Company ='"+this.ToString()+"'", "registration");
            if (ds.Tables[0].Rows.Count == 0)
            {
                ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID AS Wanted, Code FROM registration WHERE IsDefault = -1", "registration");
            }
            return this.GetMyID(ds.Tables[0].Rows[0]["Wanted"], ds.Tables[0].Rows[0]["Code"]);
        }

        private string GetMyID(object id, object code)
        {
            if (code != null && !string.IsNullOrEmpty(code.ToString().Trim()))
            {
                return code.ToString().Trim();
            }
            return "I" + id.ToString();
        }

        /// <summary>
        /// Looks up the first partner whose PartnerIDField column equals the value. Single quotes
        /// are doubled so the value stays one SQL string literal, so A'B becomes A''B. A null
        /// parameter is treated as an empty string. Returns 0 when no partner matches or the ID is
        /// NULL.
        /// </summary>
        private int GetPartnerID(string parameter)
        {
            int id = 0;

            string safeParameter = (parameter ?? "").Replace("'", "''");
            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT TOP 1 ID FROM partners WHERE " + PartnerIDField + " ='" + safeParameter + "'","partners");
            if (ds.Tables[0].Rows.Count > 0)
            {
                if (ds.Tables[0].Rows[0]["ID"].GetType() == typeof(DBNull)) return 0;

                id = Convert.ToInt32(ds.Tables[0].Rows[0]["ID"]);
            }

            return id;
        }

        /// <summary>
        /// Reverse of GetPartnerID: returns a partner's PartnerIDField value as text, or an empty
        /// string when there is no such partner or the value is NULL.
        /// </summary>
        private string GetPartnerCode(int id)
        {
            string code = "";

            DataSet ds = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT " + PartnerIDField + "  FROM partners WHERE  ID = " + id.ToString(), "partners");
            if (ds.Tables[0].Rows.Count > 0)
            {
                if (ds.Tables[0].Rows[0][PartnerIDField.ToString()].GetType() == typeof(DBNull)) return "";

                    code = ds.Tables[0].Rows[0][PartnerIDField.ToString()].ToString();
            }

            return code;
        }

        /// <summary>
        /// On first use in a run, loads the KIDField column of all goods as ItemID. Returns 1 when
        /// the good is missing or its value cannot be converted, and caps values above 1 at 1, so 6
        /// becomes 1 while 0.5 stays 0.5. Dividing a quantity by a positive result therefore never
        /// makes it smaller.
        /// </summary>
        private double GetRatio(String id)
        {
            double qtty = 1;

            if (dsRatio == null)
            {
                dsRatio = GlobalData.WHPro.dbApp.ExecuteDataset("SELECT " + KIDField + " AS ItemID, ID FROM goods", "goods");
            }
            if (dsRatio.Tables[0].Rows.Count > 0)
            {
                DataRow[] rows = dsRatio.Tables[0].Select("ID = " + id);
                if (rows.Length == 0) return qtty;
                try
                {
                    qtty = Convert.ToDouble(rows[0]["ItemID"]);
                }
                catch { }
            }
            if (qtty > 1) qtty = 1;
            return qtty;
        }

        /// <summary>
        /// Every progress event sets zipIsWorking and pumps messages. Saving_Completed clears the
        /// flag, then tries to delete folderToWatch\entry for each entry of filesList whose text
        /// lacks status, ignoring any failure.
        /// </summary>
        private void zip_SaveProgress(object sender, Zip.SaveProgressEventArgs e)
        {
            zipIsWorking = true;
            System.Windows.Forms.Application.DoEvents();

            switch (e.EventType)
            {
                case Zip.ZipProgressEventType.Saving_Completed:
                    zipIsWorking = false;
                    foreach (string file in filesList)
                    {
                        if (!file.Contains("status"))
                        {
                            try
                            {
                                File.Delete(folderToWatch + "\\" + file);
                            }
                            catch { }
                        }
                    }
                    break;
            }
        }
    }
}
