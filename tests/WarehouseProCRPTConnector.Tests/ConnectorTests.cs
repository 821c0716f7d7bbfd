/*
 * Starts the CRPT connector the way the Utility Center does, from a settings file in a fresh
 * temporary folder, and checks its HTTP routes end to end. The Connector fixture makes a signing
 * certificate with openssl and imports it with certmgr into a per-run user store. It then picks a
 * free loopback port, writes two server entries, and loads and auto-starts them. xUnit builds one
 * fixture for all ConnectorTests and disposes it after them, stopping every server. Tests reach
 * the first server only through Call, which sends a request on the shared HttpClient and parses
 * any JSON reply.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using Newtonsoft.Json.Linq;
using Xunit;

namespace TelbebexUtilityCenter.Tests {
	/// <summary>
	/// The CRPT connector as the Utility Center starts it from its settings file, on a free loopback
	/// port, against the CRPT stand-in (stubs/CRPT, .ci/services), signing with a test certificate in
	/// a personal store of its own. A second server lacks its INN.
	/// </summary>
	public class Connector : IDisposable {
		/// <summary>
		/// Marking codes the CRPT service answers differently: Owned is attached by the attach
		/// test, Sold is reported sold and owned by this participant, and Foreign belongs to
		/// another participant, so its attach is refused.
		/// </summary>
		public const string Owned = "0104600439931256215Ab3cD", Sold = "0104600439931263215Ef6gH", Foreign = "0104600439931270215Jk9mN";
		/// <summary>
		/// Shared by every test through the fixture. Its BaseAddress is set once in the constructor
		/// before any request, because HttpClient refuses a change after its first send.
		/// </summary>
		public readonly HttpClient Http = new HttpClient();

		public Connector() {
			// A GUID-named folder per fixture keeps the data, settings and certificate stores of
			// separate runs apart.
			string folder = Path.Combine(Path.GetTempPath(), "whpro-crpt-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			// Set before anything below runs, so the openssl and certmgr children started by Run
			// inherit the variables, and X509Store in this process uses the same folder.
			Environment.SetEnvironmentVariable("TELBEBEX_DATA", folder);
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder);   // Mono's certificate stores
			string pfx = Path.Combine(folder, "signer.pfx"), key = Path.Combine(folder, "key.pem"), cert = Path.Combine(folder, "cert.pem");
			string thumbprint;
			// Each pass makes a new key pair and so a new thumbprint; the loop ends only once the
			// user store holds that certificate together with its private key.
			do {
				Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=Signer -keyout {key} -out {cert}");
				// The password "test" must match the -p given to certmgr and the one used to open
				// the file on the next lines.
				Run("openssl", $"pkcs12 -export -in {cert} -inkey {key} -out {pfx} -passout pass:test -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1");
				// The -c switch adds to the current user's store named My, the same store
				// StoredWithKey opens.
				Run("certmgr", $"-add -c -p test My {pfx}");
				// This thumbprint is later written into server 1's settings as StringOption0.
				thumbprint = new X509Certificate2(pfx, "test").Thumbprint;
			} while (!StoredWithKey(thumbprint));
			// Binding to port 0 lets the OS choose a free loopback port; the listener is stopped
			// at once so the connector can bind that port itself.
			var port = new TcpListener(IPAddress.Loopback, 0);
			port.Start();
			Http.BaseAddress = new Uri($"http://127.0.0.1:{((IPEndPoint)port.LocalEndpoint).Port}/");
			port.Stop();
			string settings = Path.Combine(folder, "UtilityCenter.config");
			// Server 1 gets the thumbprint, ECR token, INN, KPP, the chosen port and the CRPT
			// address. Server 2 has the same token but no StringOption2 (INN), which the first
			// test expects to keep it from starting.
			File.WriteAllText(settings, "<UtilityCenter>" +
				Server(1, ("OptionList1", "Юрлицо;"), ("StringOption0", thumbprint), ("StringOption1", "ecr-7701234567"), ("StringOption2", "7701234567"),
					("StringOption3", "770101001"), ("StringOption5", Http.BaseAddress.Port.ToString()), ("HTTPAddress", "http://127.0.0.1:8096")) +
				Server(2, ("OptionList1", "Юрлицо;"), ("StringOption1", "ecr-7701234567"), ("StringOption5", "1")) + "</UtilityCenter>");
			// The global config must be replaced before LoadServers reads the server entries.
			// Servers is cleared first so entries left from an earlier load in this process are
			// not started again.
			GlobalData.Config = new UtilityCenterConfig(settings);
			ServerHost.Servers.Clear();
			ServerHost.LoadServers(AppDomain.CurrentDomain.BaseDirectory);
			ServerHost.StartAutoStartServers();
		}

		/// <summary>
		/// Builds one Server element of the connector type with AutoStart on, then one Setting per
		/// pair. Values are inserted without XML escaping, so they must not hold quotes or angle
		/// brackets.
		/// </summary>
		private static string Server(int id, params (string name, string value)[] settings) =>
			$"<Server Id=\"{id}\" Type=\"WarehouseProCRPTConnector.WarehouseProCRPTConnector\"><Setting Name=\"AutoStart\" Value=\"True\"/>" +
			string.Concat(settings.Select(s => $"<Setting Name=\"{s.name}\" Value=\"{s.value}\"/>")) + "</Server>";

		/// <summary>
		/// Whether the user's store holds the certificate with its private key: Mono's store loses the
		/// key of a few generated keys in a hundred, and such a key is made again.
		/// </summary>
		private static bool StoredWithKey(string thumbprint) {
			// Opened read-only and always closed in finally, so each retry sees the store as
			// certmgr left it.
			var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
			store.Open(OpenFlags.ReadOnly);
			try {
				// With validOnly false, the self-signed test certificate matches even though it
				// chains to no trusted root.
				return store.Certificates.Find(X509FindType.FindByThumbprint, thumbprint, false).Cast<X509Certificate2>().Any(c => c.HasPrivateKey);
			} finally {
				store.Close();
			}
		}

		/// <summary>
		/// Standard output is drained and discarded before waiting, so a chatty child cannot block
		/// on a full pipe. A nonzero exit fails the test with the child's error text.
		/// </summary>
		private static void Run(string program, string arguments) {
			using (Process process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true })) {
				process.StandardOutput.ReadToEnd();
				string error = process.StandardError.ReadToEnd();
				process.WaitForExit();
				Assert.True(process.ExitCode == 0, program + ": " + error);
			}
		}

		/// <summary>
		/// Blocks on the async calls with Result. An empty body yields a null JObject, as the 404
		/// check expects; any other body must be a JSON object or JObject.Parse throws.
		/// </summary>
		public (HttpStatusCode status, JObject json) Call(HttpMethod method, string path, string body = null) {
			var request = new HttpRequestMessage(method, path);
			if (body != null) request.Content = new StringContent(body, Encoding.UTF8, "application/json");
			HttpResponseMessage response = Http.SendAsync(request).Result;
			string text = response.Content.ReadAsStringAsync().Result;
			return (response.StatusCode, text.Length == 0 ? null : JObject.Parse(text));
		}

		/// <summary>
		/// Runs once after all tests of the class and stops every loaded server, started or not.
		/// </summary>
		public void Dispose() {
			foreach (DeviceServer server in ServerHost.Servers) ServerHost.Stop(server);
		}
	}

	public class ConnectorTests : IClassFixture<Connector> {
		private readonly Connector connector;

		public ConnectorTests(Connector connector) {
			this.connector = connector;
		}

		[Fact]
		public void OnlyTheServerWithItsINNStartsAndACompanyIsAskedForItsKPP() {
			// Servers keeps load order: index 0 is server 1 with an INN, and index 1 is server 2
			// without one.
			Assert.Equal(new[] { true, false }, ServerHost.Servers.Select(s => s.Started));
			Assert.Equal("Error: ИНН не заполнен", ServerHost.Servers[1].ServerMessage);
			// With this OptionList1 value, StringOption3 (the KPP) is shown in the property grid
			// and StringOption4 is hidden.
			Assert.Equal(new[] { true, false }, new[] { "StringOption3", "StringOption4" }.Select(n => ServerHost.Servers[0].AttributesList.Single(a => a.PropertyName == n).IsBrowsable));
		}

		[Fact]
		public void TheBaseRouteCountsTheHealthyCDNHostsAndSignsIn() {
			var (status, json) = connector.Call(HttpMethod.Get, "/");
			Assert.Equal(HttpStatusCode.OK, status);
			// ecr_token echoes server 1's StringOption1, and a non-empty token shows the sign-in
			// succeeded.
			JToken info = json["base"];
			// Of the stand-in's three hosts one is down.
			Assert.Equal(("OK", 2, "ecr-7701234567"), ((string)info["status"], (int)info["cdn_count"], (string)info["ecr_token"]));
			Assert.False(string.IsNullOrEmpty((string)info["token"]));
		}

		[Fact]
		public void CheckCodeAnswersTheCodesStateFromCRPT() {
			// The code carries GS (0x1D) separators before its 91 and 92 groups and is escaped for
			// the query. The reply's cis must equal Sold alone, without those groups.
			var (status, json) = connector.Call(HttpMethod.Get, "/check-code?code=" + Uri.EscapeDataString(Connector.Sold + "\u001d91EE10\u001d92abc"));
			Assert.Equal(HttpStatusCode.OK, status);
			JToken details = json["details_by_cis"];
			Assert.Equal((Connector.Sold, true, true, false, true), ((string)details["cis"], (bool)details["found"], (bool)details["sold"], (bool)details["realizable"], (bool)details["isOwner"]));
			Assert.Equal(new DateTime(2025, 8, 10), (DateTime)details["expireDate"]);
			Assert.False(string.IsNullOrEmpty((string)details["reqId"]));
		}

		[Fact]
		public void AttachToTapSetsTheCodesExpiryAtCRPT() {
			// A random expiry 1 to 299 days ahead keeps a date stored by an earlier run from
			// making the test pass.
			DateTime expiry = DateTime.UtcNow.Date.AddDays(new Random().Next(1, 300));
			var body = new JObject { ["cis"] = Connector.Owned, ["connectDate"] = DateTime.UtcNow, ["expirationDate"] = expiry };
			var (status, json) = connector.Call(HttpMethod.Post, "/attach-to-tap", body.ToString());
			Assert.Equal(HttpStatusCode.OK, status);
			Assert.True((bool)json["attach_to_tap"]["result"]);
			// Reading the date back through check-code confirms that CRPT stored it, not only that
			// attach answered true.
			Assert.Equal(expiry, (DateTime)connector.Call(HttpMethod.Get, "/check-code?code=" + Connector.Owned).json["details_by_cis"]["expireDate"]);
		}

		[Fact]
		public void ErrorAnswers() {
			// An unknown route gives 404 with an empty body, hence the null JObject.
			Assert.Equal((HttpStatusCode.NotFound, (JObject)null), connector.Call(HttpMethod.Get, "/check"));
			var (status, json) = connector.Call(HttpMethod.Get, "/check-code");
			// A missing code parameter is refused locally with 400 and error code 4.
			Assert.Equal((HttpStatusCode.BadRequest, 4), (status, (int)json["error"]["code"]));
			// CRPT's verdict on an ill-formed code.
			JToken details = connector.Call(HttpMethod.Get, "/check-code?code=12345").json["details_by_cis"];
			Assert.Equal((false, 1, "Код не соответствует формату"), ((bool)details["valid"], (int)details["errorCode"], (string)details["message"]));
			// CRPT refuses to connect another participant's code.
			(status, json) = connector.Call(HttpMethod.Post, "/attach-to-tap", new JObject { ["cis"] = Connector.Foreign, ["connectDate"] = DateTime.UtcNow, ["expirationDate"] = DateTime.UtcNow }.ToString());
			// The refusal comes back as 502 with error code 5, and the attach result is still
			// present and false.
			Assert.Equal((HttpStatusCode.BadGateway, 5, false), (status, (int)json["error"]["code"], (bool)json["attach_to_tap"]["result"]));
			Assert.Contains(Connector.Foreign, (string)json["error"]["message"]);
		}
	}
}
