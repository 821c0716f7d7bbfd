using System;
using System.IO;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TelbebexUtilityCenter.Tests {
	/// <summary>
	/// The warehouse the servers work on: an application data folder of its own whose App.config
	/// names a new MS SQL database (through the stand-in on the test MariaDB, .ci/services), made by
	/// Configuration.CreateServerDatabase, with a sale and a delivery with invoices and payments.
	/// </summary>
	public static class Warehouse {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-uc-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "ucwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);

		static Warehouse() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			using (var db = new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL)) {
				db.ExecuteNonQuery("INSERT INTO partners (Company, Company2, MOL2, TaxNo, Bulstat) VALUES (?, ?, ?, ?, ?)", "Client Ltd", "Client Ltd", "Ivan Petrov", "BG123456789", "123456789");
				db.ExecuteNonQuery("UPDATE goods SET Code = ?, Catalog1 = ? WHERE ID = 1", "G1", "702");
				// A sale of 3 at 10 + 2 VAT (36 in all) and a delivery of 5 at 4 + 0.8 VAT, each with its invoice and cash payment.
				foreach (var (operType, price, vat, invoice) in new[] { (2, 10.0, 2.0, "0000000001"), (1, 4.0, 0.8, "0000000002") }) {
					double qtty = operType == 2 ? 3 : 5;
					db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty, Sign, PriceIn, PriceOut, VatIn, VatOut, CurrencyID, CurrencyRate, Date) VALUES (?, 1, 1, 2, 1, ?, ?, ?, ?, ?, ?, 1, 1, ?)",
						operType, qtty, operType == 2 ? -1 : 1, price, price, vat, vat, new DateTime(2026, 12, 1));
					db.ExecuteNonQuery("INSERT INTO documents (Acct, OperType, InvoiceNumber, InvoiceDate, PaymentType) VALUES (1, ?, ?, ?, 1)", operType, invoice, new DateTime(2026, 12, 1));
					db.ExecuteNonQuery("INSERT INTO payments (OperType, Acct, PartnerID, ObjectID, Qtty, Mode, Sign, Type, Date) VALUES (?, 1, 2, 1, ?, 1, 1, 1, ?)", operType, qtty * (price + vat), new DateTime(2026, 12, 1));
				}
			}
		}

		/// <summary>Starts the program's server list afresh from a settings file holding these servers.</summary>
		public static string NewSettingsFile(params string[] servers) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			File.WriteAllText(file, "<UtilityCenter>" + string.Concat(servers) + "</UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			return file;
		}

		public static string ServerSection(string id, string type, params (string name, string value)[] settings) {
			string values = "";
			foreach (var (name, value) in settings) values += $"<Setting Name=\"{name}\" Value=\"{value}\"/>";
			return $"<Server Id=\"{id}\" Type=\"{type}\">{values}</Server>";
		}

		public static string NewFolder() => Directory.CreateDirectory(Path.Combine(Folder, Guid.NewGuid().ToString("N"))).FullName;
	}
}
