using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WarehouseProEDIConnector.Tests {
	/// <summary>
	/// A warehouse of its own (MS SQL through the stand-in on the test MariaDB) with a user, a VAT group,
	/// a goods group and a location; the signer's test certificate (a company's director, with INN and
	/// OGRN) and the partner's (Telbebex) in a personal store of its own; the operators' stand-ins
	/// (stubs/Platforma, stubs/CRPT) of .ci/services.
	/// </summary>
	public static class Edi {
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string CRPT = Environment.GetEnvironmentVariable("TELBEBEX_TEST_CRPT") ?? "http://127.0.0.1:8096";
		public const string Platforma = "http://127.0.0.1:8140", PlatformaData = "/tmp/warehouse-platforma";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-edi-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "ediwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		public static readonly string Inn = "77" + new Random().Next(10000000, 99999999), Ogrn = "1027700" + new Random().Next(100000, 999999);
		public static readonly string Thumbprint;
		public static readonly List<string> Messages = new List<string>();

		static Edi() {
			Directory.CreateDirectory(Folder);
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder);   // Mono's certificate stores
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name, Country = TCountry.Russia };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			using (Database db = Open()) {
				db.ExecuteNonQuery("INSERT INTO users (Name, Name2, UserLevel, GroupID) VALUES ('Оператор', 'Оператор', 1, 1)");
				db.ExecuteNonQuery("INSERT INTO vatgroups (Code, Name, VATValue) VALUES ('2', 'НДС 20%', 20)");
				db.ExecuteNonQuery("INSERT INTO goodsgroups (Code, Name) VALUES ('2', 'Поставки')");
				db.ExecuteNonQuery("UPDATE objects SET Name = 'Склад' WHERE ID = 1");
			}
			Thumbprint = Certificate("signer", $"/CN=Иванов Иван Иванович/SN=Иванов/GN=Иван Иванович/title=Директор/O=ООО Ромашка/emailAddress=ivanov@example.com/INN={Inn}/OGRN={Ogrn}/SNILS=12345678901");
			Certificate("partner", "/CN=Telbebex partner");
		}

		public static Database Open() => new Database(Server, "root", "telbebex", Name, Database.DatabaseTypes.MSSQL);

		private static string Certificate(string name, string subject) {
			string pfx = Path.Combine(Folder, name + ".pfx"), key = Path.Combine(Folder, name + ".key"), cert = Path.Combine(Folder, name + ".pem");
			string thumbprint;
			do {
				Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 30 -utf8 -subj \"{subject}\" -keyout {key} -out {cert}");
				Run("openssl", $"pkcs12 -export -in {cert} -inkey {key} -out {pfx} -passout pass:test -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1");
				Run("certmgr", $"-add -c -p test My {pfx}");
				thumbprint = new X509Certificate2(pfx, "test").Thumbprint;
			} while (!StoredWithKey(thumbprint));
			return thumbprint;
		}

		/// <summary>
		/// Whether the user's store holds the certificate with its private key: Mono's store loses the
		/// key of a few generated keys in a hundred, and such a key is made again.
		/// </summary>
		private static bool StoredWithKey(string thumbprint) {
			var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
			store.Open(OpenFlags.ReadOnly);
			try {
				return store.Certificates.Find(X509FindType.FindByThumbprint, thumbprint, false).Cast<X509Certificate2>().Any(c => c.HasPrivateKey);
			} finally {
				store.Close();
			}
		}

		private static void Run(string program, string arguments) {
			using (Process process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true })) {
				process.StandardOutput.ReadToEnd();
				string error = process.StandardError.ReadToEnd();
				process.WaitForExit();
				Assert.True(process.ExitCode == 0, program + ": " + error);
			}
		}

		/// <summary>
		/// Starts the program's servers from a settings file holding the connector with the provider
		/// and settings given, while the forms it opens are answered on their own thread: message boxes
		/// are recorded and closed, the others handed to the answer (which closes them).
		/// </summary>
		public static DeviceServer Start(string provider, string exchange, Action<Form> answer, params (string name, string value)[] settings) {
			string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".config");
			var all = new[] { ("OptionList1", provider + ";"), ("OptionList2", "Оператор;"), ("OptionList3", "НДС 20%;"), ("GlobalExchangeFolder", exchange),
				("ServerObject", "Склад"), ("GoodsGroup", "Поставки"), ("DocumentType", "CompoundDoc"), ("HTTPAddress", Platforma), ("StringOption2", CRPT),
				("UserLogin", Thumbprint) }.Concat(settings);
			File.WriteAllText(file, "<UtilityCenter><Server Id=\"1\" Type=\"WarehouseProEDIConnector.WarehouseProRussianEDIConnector\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
				string.Concat(all.Select(s => $"<Setting Name=\"{s.Item1}\" Value=\"{s.Item2}\"/>")) + "</Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			var answered = new HashSet<Form>();
			var answerer = new Thread(() => {
				try {
					while (true) {
						try {
							foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
								if (form.IsHandleCreated && form.Visible && answered.Add(form))
									form.BeginInvoke(new Action(() => {
										if (form.GetType().DeclaringType == typeof(MessageBox)) {
											Messages.Add(string.Join(" ", form.Controls.Cast<Control>().Select(c => c.Text)));
											form.Close();
										} else answer(form);
									}));
						} catch (InvalidOperationException) {
						}
						Thread.Sleep(200);
					}
				} catch (ThreadInterruptedException) {
				}
			}) { IsBackground = true };
			answerer.Start();
			try {
				ServerHost.StartAutoStartServers();
			} finally {
				answerer.Interrupt();
				answerer.Join();
			}
			return ServerHost.Servers.Single();
		}

		public static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true)[0];

		public static void Click(Form form, string button) => Find<Button>(form, button).PerformClick();

		/// <summary>The text of the file of the stand-in's data folder (empty when there is none).</summary>
		public static string Stored(params string[] path) {
			string file = Path.Combine(new[] { PlatformaData }.Concat(path).ToArray());
			return File.Exists(file) ? File.ReadAllText(file) : "";
		}

		/// <summary>A seller's UPD (КНД 1115131) in the FNS layout, its goods lines as (code, name, quantity, price).</summary>
		public static string Upd(string fileId, string number, string seller, params (string code, string name, double qtty, double price)[] lines) =>
			"<?xml version=\"1.0\" encoding=\"windows-1251\"?>\n" +
			$"<Файл ИдФайл=\"{fileId}\" ВерсФорм=\"5.01\"><СвУчДокОбор ИдОтпр=\"2BE-SELLER\" ИдПол=\"2BE-BUYER\"/>" +
			$"<Документ КНД=\"1115131\" Функция=\"СЧФДОП\"><СвСчФакт НомерСчФ=\"{number}\" ДатаСчФ=\"05.03.2026\" КодОКВ=\"643\">" +
			$"<СвПрод>{seller}<Адрес><АдрРФ Индекс=\"141400\" КодРегион=\"50\" Город=\"Химки\" Улица=\"Ленина\" Дом=\"5\"/></Адрес></СвПрод></СвСчФакт><ТаблСчФакт>" +
			string.Concat(lines.Select((l, i) => FormattableString.Invariant($"<СведТов НомСтр=\"{i + 1}\" НаимТов=\"{l.name}\" КолТов=\"{l.qtty}\" ЦенаТов=\"{l.price}\" НалСт=\"20%\" СтТовУчНал=\"{l.qtty * l.price * 1.2}\"><ДопСведТов КодТов=\"{l.code}\"/></СведТов>"))) +
			FormattableString.Invariant($"<ВсегоОпл СтТовУчНалВсего=\"{lines.Sum(l => l.qtty * l.price * 1.2)}\"><СумНалВсего><СумНал>{lines.Sum(l => l.qtty * l.price * 0.2)}</СумНал></СумНалВсего></ВсегоОпл></ТаблСчФакт></Документ></Файл>");
	}
}
