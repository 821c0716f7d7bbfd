using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models.ViewModels;
using KalkanCryptCOMLib;
using Telbebex.Data;
using Telbebex.Setup;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using Xunit;
using static Telbebex.Common.CommonModule;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace InvoiceKazakhstan.Services.Tests {
	/// <summary>
	/// A warehouse of its own, the module loaded by the program with its HTTPAddress setting on the
	/// IS ESF stand-in of .ci/services, a key store (PKCS#12) for the KalkanCrypt stand-in, and two
	/// taxpayers of their own on the stand-in: a seller and its customer.
	/// </summary>
	public static class Esf {
		public const string Address = "https://127.0.0.1:8111";
		public static readonly string Server = Environment.GetEnvironmentVariable("TELBEBEX_TEST_SERVER") ?? "127.0.0.1,3307";
		public static readonly string Folder = Path.Combine(Path.GetTempPath(), "whpro-esf-" + Guid.NewGuid().ToString("N"));
		public static readonly string Name = "esfwh_" + Guid.NewGuid().ToString("N").Substring(0, 8);
		public static readonly string KeyStore = Path.Combine(Folder, "key.p12");
		public static readonly string Seller = Tin(), Customer = Tin();

		static Esf() {
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", Folder);
			Environment.SetEnvironmentVariable(Database.MSSQLStandInVariable, "MsSqlStandIn.StandInConnection, MsSqlStandIn");
			Directory.CreateDirectory(Folder);
			var config = new Configuration { DatabaseType = TDBAccessType.MSSQL, ServerName = Server, UserName = "root", UserPassword = "telbebex", DatabaseName = Name };
			using (var server = new Database(Server, "root", "telbebex", "", Database.DatabaseTypes.MSSQL))
				config.CreateServerDatabase(server, TDBAccessType.MSSQL, Name, "telbebex");
			string key = Path.Combine(Folder, "key.pem"), cert = Path.Combine(Folder, "cert.pem");
			Run($"req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=Taxpayer -keyout {key} -out {cert}");
			Run($"pkcs12 -export -in {cert} -inkey {key} -out {KeyStore} -passout pass:test -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1");
			// The stand-in's own certificate is the one trusted.
			string standIn = new X509Certificate2("/tmp/warehouse-esf/cert.pem").GetCertHashString();
			ServicePointManager.ServerCertificateValidationCallback = (s, c, chain, errors) => c != null && c.GetCertHashString() == standIn;
			string file = Path.Combine(Folder, "UtilityCenter.config");
			File.WriteAllText(file, $"<UtilityCenter><Server Id=\"1\" Type=\"InvoiceKazakhstan.Invoice_Kazakhstan\"><Setting Name=\"HTTPAddress\" Value=\"{Address}\"/></Server></UtilityCenter>");
			GlobalData.Config = new UtilityCenterConfig(file);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			SessionDataManagerFacade.setAuthCertPath(KeyStore);
			SessionDataManagerFacade.setAuthCertPin("test");
			SessionDataManagerFacade.setSignCertPath(KeyStore);
			SessionDataManagerFacade.setSignCertPin("test");
		}

		private static string Tin() => "9" + (Guid.NewGuid().GetHashCode() & 0x7fffffff).ToString("D11");

		private static void Run(string arguments) {
			using (var p = Process.Start(new ProcessStartInfo("openssl", arguments) { UseShellExecute = false, RedirectStandardError = true })) {
				p.StandardError.ReadToEnd();
				p.WaitForExit();
			}
		}

		/// <summary>Logs in as the taxpayer, as the login window does: the services anew, the session opened.</summary>
		public static void LogIn(string tin) {
			SessionDataManagerFacade.clearServices();
			SessionDataManagerFacade.setUserTin(tin);
			Assert.True(SessionServiceOperationsFacade.StartSession());
		}

		/// <summary>
		/// The manager's view model of the taxpayer, built as its window builds it, once its mirror
		/// tables are synchronised (the last one, UForms, done or its failure logged).
		/// </summary>
		public static InvoiceKZManagerViewModel Manager(string tin) {
			LogIn(tin);
			bool failed = false;
			Action<string> last = m => failed |= m.Contains("CreateUFormUpdatesTable");
			Logger.MessageRegistered += last;
			try {
				var manager = new InvoiceKZManagerViewModel();
				for (int i = 0; i < 300 && !failed && !manager.UFormSourceInfoTable_UpdateComplete; i++)
					System.Threading.Thread.Sleep(100);
				Assert.True(failed || manager.UFormSourceInfoTable_UpdateComplete);
				return manager;
			} finally {
				Logger.MessageRegistered -= last;
			}
		}

		/// <summary>Signs the text with the signing key as the editors do (KalkanCrypt).</summary>
		public static string Sign(string data) {
			string signed = "";
			var kalc = (KalkanCryptCOM)Activator.CreateInstance(typeof(KalkanCryptCOM));
			kalc.Init();
			kalc.LoadKeyStore(1, SessionDataManagerFacade.getSignCertificatePin(), SessionDataManagerFacade.getSignCertificatePath(), "");
			kalc.SignData("", 2049, data, ref signed);
			return signed;
		}
	}
}
