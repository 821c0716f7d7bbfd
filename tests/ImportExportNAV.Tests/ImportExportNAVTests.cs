/*
 * Drives the NAV exchange server through Warehouse.Run, each time with a new local folder. The
 * server either reads and writes the IN, OUT and Archive subfolders of that folder or, with
 * FtpAccount, the FTP server's in, out and sent folders, which the tests read as local files. An
 * export is four CSV files named by prefix and today's date, in code page 1251. Order files become
 * client orders, which Orders reads back and Order spells out for comparison.
 */
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using Ionic.Zip;
using Xunit;

namespace ImportExportNAV.Tests {
	/// <summary>The NAV ERP exchange through a shared folder and through the FTP server of .ci/services.</summary>
	public class ImportExportNAVTests {
		/// <summary>
		/// The FTP server's folders for the account nav, as seen on the local disk.
		/// </summary>
		private const string Ftp = "/tmp/warehouse-ftp/nav";
		private static readonly Encoding Cp1251 = Encoding.GetEncoding(1251);
		/// <summary>
		/// Day goes into the file names and Short into the dates within lines.
		/// </summary>
		private static readonly string Day = DateTime.Today.ToString("yyyyMMdd"), Short = DateTime.Today.ToString("dd.MM.yy");
		private static readonly (string, string)[] FtpAccount = { ("Interface", "FTPClient"), ("FTPServerAddress", "127.0.0.1"), ("FTPServerPort", "2110"), ("UserLogin", "nav"), ("UserPassword", "navpass") };
		/// <summary>
		/// Sorted by name, which puts articles (AI) at index 0, clients (CI) at 1, stock (NI) at 2
		/// and sales (SI) at 3.
		/// </summary>
		private static readonly string[] Written = { $"AI{Day}_02.csv", $"CI{Day}_01.csv", $"NI{Day}_03.csv", $"SI{Day}_04.csv" };

		private static string[] Lines(string file) => File.ReadAllLines(file, Cp1251);
		/// <summary>
		/// Ordinal sorting keeps the comparison with Written independent of culture.
		/// </summary>
		private static string[] Names(string folder) => Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal).ToArray();

		/// <summary>A folder of the ERP's FTP server, emptied.</summary>
		private static string FtpFolder(string name) {
			// Emptying the folder keeps files left by earlier tests from being counted.
			foreach (string file in Directory.GetFiles(Path.Combine(Ftp, name))) File.Delete(file);
			return Path.Combine(Ftp, name);
		}

		/// <summary>An order file of the ERP: a header, then a line per good of each order (an empty code for a line of no good).</summary>
		private static void WriteOrders(string file, params (string order, string code, string qtty)[] lines) {
			Directory.CreateDirectory(Path.GetDirectoryName(file));
			// The order number is field 10, the good code field 15 and the quantity field 18; the
			// later of the two dates becomes the order's date.
			File.WriteAllLines(file, new[] { "DistributorNo;ContactNoDistr;…" }.Concat(lines.Select(l =>
				$"D1;K001;C9;Магазин;Sofia;1 Main St;;;123456789;Магазин ООД;{l.order};2026-12-10;2026-12-20;2;1;{l.code};N{l.code};Item;{l.qtty};PCS;Open;Ivan;0888;2026-12-10;x.csv")), Cp1251);
		}

		/// <summary>The client orders with these notes: note, partner, location, date, good and quantity of each line.</summary>
		private static string[] Orders(params string[] notes) {
			// One placeholder per note keeps the query parameterised; rows come in the order of
			// their IDs.
			using (var db = Warehouse.Open())
				return db.ExecuteDataset("SELECT o.Note, o.PartnerID, o.ObjectID, o.Date, g.Code, o.Qtty FROM operations o JOIN goods g ON g.ID = o.GoodID " +
					"WHERE o.OperType = 19 AND o.Note IN (" + string.Join(", ", notes.Select(n => "?")) + ") ORDER BY o.ID", notes).Tables[0].Rows.Cast<DataRow>()
					.Select(r => string.Format(CultureInfo.InvariantCulture, "{0} {1} {2} {3:yyyy-MM-dd} {4} {5}", r.ItemArray)).ToArray();
		}

		/// <summary>
		/// The form of one row of Orders for the client of the fixture at location 1.
		/// </summary>
		private static string Order(string note, string code, double qtty) => string.Format(CultureInfo.InvariantCulture, "{0} {1} 1 2026-12-20 {2} {3}", note, Warehouse.Client, code, qtty);

		[Fact]
		public void ClientsArticlesStockAndSalesAreWrittenToTheSharedFolderAndArchived() {
			string folder = Warehouse.NewFolder(), inFolder = Path.Combine(folder, "IN");
			Assert.True(Warehouse.Run(folder, 30, ("StartTypeSendData", "StartProgram")));

			Assert.Equal(Written, Names(inFolder));
			Assert.Equal(new[] { "I1;K001;Магазин  ООД;Sofia;1 Main St;123456789;;;;;" }, Lines(Path.Combine(inFolder, Written[1])));
			Assert.Equal(new[] { "I1;G001;3800001;Кафе Арабика;PCS;1", "I1;G002;;Tea;PCS;1" }, Lines(Path.Combine(inFolder, Written[0])));
			// Stock in packs of the good's ratio, which counts only up to 1.
			Assert.Equal(new[] { $"I1;{Short};G001;G001;50", $"I1;{Short};G002;G002;12" }, Lines(Path.Combine(inFolder, Written[2])));
			// The lines of a sale, numbered in the order they come (their date is the same).
			string[][] sales = Lines(Path.Combine(inFolder, Written[3])).Select(l => l.Split(';')).OrderBy(f => f[7]).ToArray();
			Assert.Equal(new[] { "1", "2" }, sales.Select(f => f[6]).OrderBy(n => n));
			// These lines are compared without field 6, whose values are checked above as a set.
			Assert.Equal(new[] { $"I1;K001;;9001;{Short};2;G001;;8;10;;;;77", $"I1;K001;;9001;{Short};2;G002;;3;3;;;;" }, sales.Select(f => string.Join(";", f.Where((_, i) => i != 6))));
			// The archive holds exactly the four files written.
			using (var zip = ZipFile.Read(Directory.GetFiles(Path.Combine(folder, "Archive", "IN")).Single()))
				Assert.Equal(Written, zip.EntryFileNames.OrderBy(f => f, StringComparer.Ordinal));
		}

		[Fact]
		public void TheFilesAreUploadedToTheErpsInFolderAndArchived() {
			string folder = Warehouse.NewFolder();
			FtpFolder("in");
			Assert.True(Warehouse.Run(folder, 30, FtpAccount.Concat(new[] { ("StartTypeSendData", "StartProgram") }).ToArray()));

			Assert.Equal(Written, Names(Path.Combine(Ftp, "in")));
			Assert.Equal(new[] { "I1;G001;3800001;Кафе Арабика;PCS;1", "I1;G002;;Tea;PCS;1" }, Lines(Path.Combine(Ftp, "in", Written[0])));
			// After the upload the local IN folder is empty, and its files sit in a single
			// archive.
			Assert.Empty(Directory.GetFiles(Path.Combine(folder, "IN")));
			Assert.Single(Directory.GetFiles(Path.Combine(folder, "Archive", "IN")));
		}

		[Fact]
		public void OrdersOfTheSharedFolderBecomeClientOrdersInThePacksOfTheirGoods() {
			string folder = Warehouse.NewFolder(), file = Path.Combine(folder, "OUT", "OO00000000501.csv");
			// A line with an empty code names no good and yields no order row.
			WriteOrders(file, ("N-501", "G001", "3"), ("N-501", "", "9"), ("N-501", "G002", "2"), ("N-502", "G002", "1"));
			Assert.True(Warehouse.Run(folder, 30, ("StartTypeGetData", "StartProgram")));

			// Quantities are turned into each good's packs: 3 of G001 become 1.5, while 2 of G002
			// become 12 and 1 becomes 6.
			Assert.Equal(new[] { Order("N-501", "G001", 1.5), Order("N-501", "G002", 12), Order("N-502", "G002", 6) }, Orders("N-501", "N-502"));
			// A processed order file is kept under the suffix .old.
			Assert.Equal(new[] { "OO00000000501.csv.old" }, Names(Path.Combine(folder, "OUT")));
		}

		[Fact]
		public void OrdersAndSettingsAreTakenFromTheErpsFtpFolders() {
			string folder = Warehouse.NewFolder();
			WriteOrders(Path.Combine(FtpFolder("sent"), "OO00000000601.csv"), ("N-601", "G001", "4"));
			File.WriteAllLines(Path.Combine(FtpFolder("out"), "nav.ini"), new[] { "[Distributor]", "Distributor No.=D77" });
			Assert.True(Warehouse.Run(folder, 30, FtpAccount.Concat(new[] { ("StartTypeGetData", "StartProgram") }).ToArray()));

			Assert.Equal(new[] { Order("N-601", "G001", 2) }, Orders("N-601"));
			// Both FTP folders are emptied, and their files are copied into the local OUT folder.
			Assert.Empty(Directory.GetFiles(Path.Combine(Ftp, "sent")).Concat(Directory.GetFiles(Path.Combine(Ftp, "out"))));
			Assert.Equal(new[] { "OO00000000601.csv.old", "nav.ini" }, Names(Path.Combine(folder, "OUT")));
		}

		[Fact]
		public void AnIniFileOfTheErpNamesTheDistributorAndTheFtpAccount() {
			string folder = Warehouse.NewFolder();
			FtpFolder("in");
			Directory.CreateDirectory(Path.Combine(folder, "OUT"));
			File.WriteAllLines(Path.Combine(folder, "OUT", "nav.ini"), new[] { "[Connection]", "Server=127.0.0.1", "Port=2110", "User=nav", "Password=navpass", "[Distributor]", "Distributor No.=D77" });
			// The wrong password in the settings is overridden by the [Connection] section of
			// nav.ini, so the upload below can only succeed with the file's account.
			Assert.True(Warehouse.Run(folder, 30, FtpAccount.Concat(new[] { ("UserPassword", "wrong"), ("StartTypeSendData", "StartProgram") }).ToArray()));

			// The distributor number from nav.ini, D77, takes the place of I1 in the first field.
			Assert.Equal("D77;K001;", Lines(Path.Combine(Ftp, "in", Written[1])).Single().Substring(0, 9));
		}

		[Fact]
		public void InAutomaticModeEachSaleIsSentOnce() {
			using (var db = Warehouse.Open()) {
				// Deleting this key clears the server's record of what it has already sent.
				db.ExecuteNonQuery("DELETE FROM configuration WHERE [Key] = 'UCNAV'");
				Warehouse.Sell(db, 9002, DateTime.Today.AddDays(-1), ("G002", 5, 2, ""));
			}
			string first = Warehouse.NewFolder(), second = Warehouse.NewFolder();
			Assert.True(Warehouse.Run(first, 30, ("StartTypeSendData", "StartProgram"), ("BoolOption1", "True")));
			// The second run starts after the first, so it finds no new sales.
			Assert.True(Warehouse.Run(second, 30, ("StartTypeSendData", "StartProgram"), ("BoolOption1", "True")));

			// The first run sends every sale since the first one, the next only those entered after it.
			Assert.Equal(new[] { "9002", "9001", "9001" }, Lines(Path.Combine(first, "IN", Written[3])).Select(l => l.Split(';')[3]));
			// The second run writes no sales file, only the other three.
			Assert.Equal(Written.Take(3), Names(Path.Combine(second, "IN")));
		}

		[Fact]
		public void OnceModeWaitsForItsDateAndTimeThenStops() {
			// Past second 50, sleeping into the next minute keeps the chosen minute from rolling
			// over while the test sets up.
			if (DateTime.Now.Second > 50) Thread.Sleep((61 - DateTime.Now.Second) * 1000);
			DateTime at = DateTime.Now.AddMinutes(2);
			string folder = Warehouse.NewFolder();
			WriteOrders(Path.Combine(folder, "OUT", "OO00000000701.csv"), ("N-701", "G002", "1"));
			// The time is written with 00 seconds, so the run is due at the start of that minute;
			// 150 seconds covers the two-minute wait.
			Assert.True(Warehouse.Run(folder, 150, ("StartTypeGetData", "Once"), ("TimeToGetData", at.ToString("MM/dd/yyyy HH:mm:00", CultureInfo.InvariantCulture))));

			// Subtracting the seconds gives the start of the minute the schedule names.
			Assert.True(DateTime.Now >= at.AddSeconds(-at.Second));
			Assert.Equal(new[] { Order("N-701", "G002", 6) }, Orders("N-701"));
		}
	}
}
