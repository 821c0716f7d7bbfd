using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WarehouseProExportToScales.Tests {
	/// <summary>
	/// The warehouse the scale servers export from: an application data folder of its own whose
	/// App.config names a new MS SQL database (through the stand-in on the test MariaDB,
	/// .ci/services), made by Configuration.CreateServerDatabase, with weighed goods in the groups
	/// Meat (ID 2, code 001) and Fish (ID 3, code 002), and goods that no export takes. The scales are folders of
	/// the SDK stand-ins (stubs/AclasSDK, stubs/ElSdk).
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-scaleexports-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "scaleswh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		public static readonly string Scales = Path.Combine(Folder, "scales");
		private static int scaleCount;

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable("SCALES_STANDIN_DIR", Scales);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			using (var db = new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL)) {
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('001', 'Meat'), ('002', 'Fish'), ('01', 'Misc')");
				const string good = "INSERT INTO goods (Code, Name, Name2, Measure1, BarCode1, PriceOut2, PriceOut10, Description, Catalog1, Catalog2, GroupID, IsVeryUsed, Deleted) VALUES (?, ?, ?, 'kg', ?, ?, ?, ?, ?, ?, ?, ?, ?)";
				db.ExecuteNonQuery(good, "101", "Chicken", "Пилешко филе|охладено|BG", "28ww.wwwc", 3.456, 3, "Fresh chicken", "C1", "x", 2, -1, 0);
				db.ExecuteNonQuery(good, "102", "Salmon", "Сьомга", "29wwwwwc", 20, 0, "", "", "", 3, 0, 0);
				// Not weighed, in a group whose code is too short, and deleted.
				db.ExecuteNonQuery(good, "103", "Ham", "Шунка", "3800000000017", 9, 0, "", "", "", 2, 0, 0);
				db.ExecuteNonQuery(good, "104", "Olives", "Маслини", "28ww.wwwc", 7, 0, "", "", "", 4, 0, 0);
				db.ExecuteNonQuery(good, "105", "Pork", "Свинско", "28ww.wwwc", 8, 0, "", "", "", 2, 0, -1);
			}
		}

		/// <summary>A new scale of the stand-ins: its folder, and its address in ip.</summary>
		public static string NewScale(out string ip) {
			ip = "127.0.1." + Interlocked.Increment(ref scaleCount);
			return Directory.CreateDirectory(Path.Combine(Scales, ip)).FullName;
		}

		/// <summary>
		/// Starts the program's servers afresh from a settings file holding these servers, under a
		/// comma-decimal culture; closes the message box a server shows when its start fails.
		/// </summary>
		public static void Start(params string[] servers) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, "<UtilityCenter>" + string.Concat(servers) + "</UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			CultureInfo culture = Thread.CurrentThread.CurrentCulture;
			var closer = new Thread(() => {
				try {
					for (;;) {
						foreach (Form form in Application.OpenForms.Cast<Form>().ToList()) form.BeginInvoke(new Action(form.Close));
						Thread.Sleep(200);
					}
				} catch (ThreadInterruptedException) { }
			}) { IsBackground = true };
			closer.Start();
			try {
				Thread.CurrentThread.CurrentCulture = new CultureInfo("bg-BG");
				ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
				ServerHost.StartAutoStartServers();
			} finally {
				Thread.CurrentThread.CurrentCulture = culture;
				closer.Interrupt();
			}
		}

		public static string ServerSection(string id, string type, params (string name, string value)[] settings) {
			string values = "";
			foreach (var (name, value) in settings) values += $"<Setting Name=\"{name}\" Value=\"{value}\"/>";
			return $"<Server Id=\"{id}\" Type=\"{type}\">{values}</Server>";
		}

		/// <summary>A time as the settings file holds it: its time of day on another day, or the full time.</summary>
		public static string Setting(DateTime time) => time.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture);

		/// <summary>Waits up to 6 s for a file.</summary>
		public static bool Arrives(string file) {
			for (int i = 0; i < 60 && !File.Exists(file); i++) Thread.Sleep(100);
			return File.Exists(file);
		}
	}
}
