/*
 * Drives the EDI connector end to end and checks the files the EDI operator service keeps in its
 * data folder and the rows in the test warehouse database. Edi.Start writes the settings, and the
 * callbacks here fill in the forms the connector opens. Registration runs once, lazily, for the
 * first test that needs the company's GID, and later tests reuse its result. Seed writes documents
 * straight into the service's folder so the connector finds them on refresh; Document and Children
 * read back what the connector sent. Tests share process-wide state (Common, thread culture, log
 * file), and parallel runs are turned off for the assembly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using Telbebex.Data;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using WarehouseProEDIConnector.Forms;
using WarehouseProEDIConnector.Helpers;
using WarehouseProEDIConnector.Models.Data;
using WarehouseProEDIConnector.Models.Data.General;
using WarehouseProRussianEDIConnector.Client;
using WarehouseProRussianEDIConnector.Forms;
using Xunit;
using static WarehouseProEDIConnector.Tests.Edi;

namespace WarehouseProEDIConnector.Tests {
	public class EdiTests {
		/// <summary>
		/// The encoding the UPD files built by Upd declare. It writes seeded XML and decodes the
		/// connector's replies.
		/// </summary>
		private static readonly Encoding Cp1251 = Encoding.GetEncoding(1251);
		/// <summary>
		/// Lazy's default mode is thread-safe and runs Register at most once. An exception it
		/// throws is cached and rethrown to every later caller.
		/// </summary>
		private static readonly Lazy<JObject> Registration = new Lazy<JObject>(Register);

		/// <summary>
		/// The first start with the operator: the certificate's owner is registered as a user (e-mail and
		/// phone asked), then the company through the company form, filled in as a user fills it.
		/// </summary>
		private static JObject Register() {
			// The same "platforma" exchange path is reused when the documents test starts the
			// connector again.
			string exchange = Directory.CreateDirectory(Path.Combine(Folder, "platforma")).FullName;
			// The callback runs on the UI thread through Start's answerer. Any form it does not
			// expect is closed so startup can go on.
			Start("Платформа ЭДО", exchange, form => {
				if (form is UserRegistrationForm) {
					Find<TextBox>(form, "tbEmail").Text = "ivanov@example.com";
					// The phone is typed without the leading 7; the stored user phone is expected
					// as 7 followed by these ten digits.
					Find<MaskedTextBox>(form, "tbPhone").Text = "9161234567";
					Click(form, "btnSave");
				} else if (form is CompanyRegistrationForm) {
					foreach (var field in new Dictionary<string, string> { { "tbKPPCompany", "770101001" }, { "tbTaxBranchCompany", "7701" }, { "tbEmailCompany", "office@romashka.ru" },
						{ "tbZIPCode", "101000" }, { "tbDistrict", "Центральный" }, { "tbCity", "Москва" }, { "tbSettlement", "Китай-город" }, { "tbStreet", "Тверская" },
						{ "tbHouse", "1" }, { "tbBuilding", "2" }, { "tbApartment", "3" } })
						Find<TextBox>(form, field.Key).Text = field.Value;
					Find<MaskedTextBox>(form, "tbPhoneCompany").Text = "4951234567";
					ComboBox state = Find<ComboBox>(form, "cbState");
					// Picks the region whose ID column is 77. If none matches, FindIndex gives -1,
					// which clears the selection.
					state.SelectedIndex = state.Items.Cast<DataRowView>().ToList().FindIndex(r => r["ID"].ToString() == "77");
					Click(form, "btnSave");
				} else form.Close();
			});
			// The company is found by this run's random INN, so subscribers from earlier runs in
			// the shared data folder do not interfere. Single throws if registration stored none
			// or more than one.
			return JArray.Parse(Stored("subscribers.json")).Cast<JObject>().Single(s => (string)s["details"]["inn"] == Inn);
		}

		[Fact]
		public void CompanyRegistrationSendsEveryFieldOfTheForm() {
			// The first access runs Register.
			JObject company = Registration.Value;
			Assert.Equal("LE", (string)company["type"]);
			Assert.Equal(new JObject { ["name"] = "ООО Ромашка", ["inn"] = Inn, ["kpp"] = "770101001", ["ogrn"] = Ogrn, ["tax_branch"] = "7701",
				["address"] = new JObject { ["zip"] = "101000", ["state"] = "77", ["city"] = "Москва", ["district"] = "Центральный", ["settlement"] = "Китай-город",
					["street"] = "Тверская", ["house"] = "1", ["building"] = "2", ["apartment"] = "3" } }, company["details"]);
			// members[0] is the id of the user registered from the certificate's owner.
			JObject user = JArray.Parse(Stored("users.json")).Cast<JObject>().Single(u => (long)u["id"] == (long)company["members"][0]);
			Assert.Equal("ivanov@example.com", (string)user["user"]["email"]);
			Assert.Equal("79161234567", (string)user["user"]["phone"]);
			// The position comes from the title field of the signer certificate's subject.
			Assert.Equal("Директор", (string)user["user"]["position"]);
			// The GID must also be saved in the warehouse's Configuration table under user 2.
			using (Database db = Open())
				Assert.Equal((string)company["gid"], db.ExecuteScalar("SELECT [Value] FROM Configuration WHERE [Key] = 'PlatformaCompanyGID' AND UserID = 2").ToString());
		}

		[Fact]
		public void ASoleTradersFullNameIsSplitIntoLastFirstAndMiddleNameAndTheStoredAddressIsKept() {
			// The form writes to the shared Common.MyCompany, so the old object is put back in
			// finally whatever the outcome.
			SCompany company = Common.MyCompany;
			try {
				Common.MyCompany = new SCompany();
				Common.MyCompany.Address.City = "Москва";
				Common.MyCompany.Address.ZIP = "101000";
				var form = new CompanyRegistrationForm();
				form.Show();
				// Index 1 switches the form to the individual fields filled below.
				Find<ComboBox>(form, "cbRegistrationType").SelectedIndex = 1;
				foreach (var field in new Dictionary<string, string> { { "tbFullNameIndividual", "Петров Пётр Петрович" }, { "tbINNIndividual", "770123456789" },
					{ "tbTaxBranchIndividual", "7701" }, { "tbOGRNIndividual", "304770000123456" }, { "tbEmailIndividual", "petrov@example.com" } })
					Find<TextBox>(form, field.Key).Text = field.Value;
				Find<MaskedTextBox>(form, "tbPhoneIndividual").Text = "9161234567";
				Find<ComboBox>(form, "cbState").SelectedIndex = 0;
				Click(form, "btnSave");
				// The full name is split on spaces into last, first and middle, in that order.
				Assert.Equal((DialogResult.OK, "Петров", "Пётр", "Петрович"), (form.DialogResult, Common.MyCompany.FullName.Last, Common.MyCompany.FullName.First, Common.MyCompany.FullName.Middle));
				// The stored address is shown, so saving keeps it.
				Assert.Equal(("Москва", "101000"), (Common.MyCompany.Address.City, Common.MyCompany.Address.ZIP));
			} finally {
				Common.MyCompany = company;
			}
		}

		/// <summary>Seeds a document of the stand-in addressed to the company; gives its ID.</summary>
		private static long Seed(string gid, string status, string xml, long? parent = null, string type = "ON_NSCHFDOPPR") {
			Directory.CreateDirectory(Path.Combine(PlatformaData, "documents"));
			// IDs continue after the largest numeric file name, so an empty or new folder starts
			// at 1 (DefaultIfEmpty(0)); files 3.json and 7.json give 8. Any non-numeric .json name
			// makes long.Parse throw.
			long id = Directory.GetFiles(Path.Combine(PlatformaData, "documents"), "*.json").Select(f => long.Parse(Path.GetFileNameWithoutExtension(f))).DefaultIfEmpty(0).Max() + 1;
			// The sender id matches the ИдОтпр in Upd's output. Sum, VAT and seller metadata are
			// the same for every seed, whatever the XML.
			var doc = new JObject { ["id"] = id, ["type"] = type, ["status"] = status, ["file_id"] = "F" + id, ["sender"] = new JObject { ["id"] = "2BE-SELLER" },
				["created"] = DateTime.Today.ToString("yyyy-MM-ddT10:00:00"), ["recipient_id"] = gid, ["parent"] = parent,
				["invoice"] = new JObject { ["num"] = "N" + id, ["date"] = "05.03.2026", ["sum"] = 240, ["vat"] = 40,
					["seller"] = new JObject { ["inn"] = "5001000001", ["kpp"] = "500101001", ["type"] = "LE", ["name"] = "ООО Поставщик" } } };
			File.WriteAllText(Path.Combine(PlatformaData, "documents", id + ".json"), doc.ToString());
			File.WriteAllBytes(Path.Combine(PlatformaData, "documents", id + ".xml"), Cp1251.GetBytes(xml));
			return id;
		}

		/// <summary>
		/// Stored gives "" for a missing file, so a missing document makes JObject.Parse throw.
		/// </summary>
		private static JObject Document(long id) => JObject.Parse(Stored("documents", id + ".json"));

		/// <summary>
		/// Scans every document; one with a null parent gives a null long? and never matches.
		/// </summary>
		private static IEnumerable<JObject> Children(long id) =>
			Directory.GetFiles(Path.Combine(PlatformaData, "documents"), "*.json").Select(f => JObject.Parse(File.ReadAllText(f))).Where(d => (long?)d["parent"] == id);

		[Fact]
		public void PlatformaDocumentsAreReadIntoTheWarehouseAcceptedAndRejected() {
			string gid = (string)Registration.Value["gid"];
			string seller = "<ИдСв><СвЮЛУч НаимОрг=\"ООО Поставщик\" ИННЮЛ=\"5001000001\" КПП=\"500101001\"/></ИдСв>";
			// Four documents: two NEW UPDs, a SIGNED confirmation whose parent is the first, and
			// one already ACCEPTED.
			long accepted = Seed(gid, "NEW", Upd("F1", "101", seller, ("PL-1", "Молоко 1 л", 10, 80), ("PL-2", "Кефир 1 л", 5, 70)));
			long confirmation = Seed(gid, "SIGNED", "<Файл ИдФайл=\"C1\"/>", accepted, "DP_PDOTPR");
			long rejected = Seed(gid, "NEW", Upd("F2", "102", seller, ("PL-1", "Молоко 1 л", 1, 80)));
			long old = Seed(gid, "ACCEPTED", Upd("F3", "103", seller, ("PL-1", "Молоко 1 л", 1, 80)));
			var shown = new List<string>();
			Start("Платформа ЭДО", Path.Combine(Folder, "platforma"), form => {
				Click(form, "btnRefresh");
				ListView list = Find<ListView>(form, "lvDocuments");
				// The first refresh is expected to list only the two NEW documents, not the
				// confirmation or the accepted one.
				shown.Add(string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.Text)));
				list.Items[0].Selected = true;
				Click(form, "btnImport");
				shown.Add(Find<Label>(form, "lblStatus").Text);
				Click(form, "btnAccept");
				shown.Add(Find<Label>(form, "lblStatus").Text);
				// Index 1 is still the rejected document, so accepting must not reorder the list.
				list.Items[1].Selected = true;
				Find<TextBox>(form, "tbReason").Text = "Неверная цена";
				Click(form, "btnReject");
				shown.Add(Find<Label>(form, "lblStatus").Text);
				// After switching the filter to Accepted, the list should hold the document just
				// accepted and the old one.
				Find<ComboBox>(form, "cbStatus").SelectedItem = EDocumentStatus.Accepted;
				Click(form, "btnRefresh");
				shown.Add(string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.Text)));
				form.Close();
			});
			// Each text is cut at its first colon, so any detail after it in the status label is
			// ignored.
			Assert.Equal(new[] { $"N{accepted},N{rejected}", $"Документ N{accepted} загружен", "Документ принят", "Документ отклонён", $"N{accepted},N{old}" },
				shown.Select(s => s.Split(':')[0]));
			Assert.Equal("ACCEPTED", (string)Document(accepted)["status"]);
			// Accepting is expected to add a signed receipt notice and a signed buyer's title. The
			// seeded confirmation is filtered out, and the sort removes dependence on creation
			// order.
			Assert.Equal(new[] { "DP_IZVPOL:SIGNED", "ON_NSCHFDOPPOK:SIGNED" }, Children(accepted).Where(d => (string)d["type"] != "DP_PDOTPR").Select(d => d["type"] + ":" + d["status"]).OrderBy(s => s));
			// The seeded confirmation gets its own receipt notice.
			Assert.Equal("DP_IZVPOL:SIGNED", Children(confirmation).Select(d => d["type"] + ":" + d["status"]).Single());
			Assert.Equal("REJECTED", (string)Document(rejected)["status"]);
			// The clarification request's XML, decoded as Windows-1251, must carry the typed
			// reason.
			Assert.Contains("Неверная цена", Cp1251.GetString(File.ReadAllBytes(Path.Combine(PlatformaData, "documents", Children(rejected).Single(d => (string)d["type"] == "DP_UVUTOCH")["id"] + ".xml"))));
			// Both lines must become incoming operations (OperType 1), with goods in the
			// configured group and VAT group and a partner matched by the seller's INN and name.
			using (Database db = Open())
				Assert.Equal(new[] { "PL-1 Молоко 1 л 10 80 Поставки НДС 20%", "PL-2 Кефир 1 л 5 70 Поставки НДС 20%" },
					db.ExecuteDataset("SELECT g.Code, g.Name, o.Qtty, o.PriceIn, gg.Name AS GroupName, v.Name AS VatName FROM operations o JOIN goods g ON g.ID = o.GoodID " +
						"JOIN goodsgroups gg ON gg.ID = g.GroupID JOIN vatgroups v ON v.ID = g.TaxGroup JOIN partners p ON p.ID = o.PartnerID " +
						"WHERE o.OperType = 1 AND p.Bulstat = '5001000001' AND p.Company = 'ООО Поставщик' ORDER BY g.Code").Tables[0].Rows.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray)));
		}
	
		/// <summary>
		/// The exchange folder: a UPD of a sole trader put in IN is listed (renamed to its file ID), read
		/// into the warehouse, a marking code is checked at CRPT, and the folder is archived.
		/// </summary>
		[Fact]
		public void FolderDocumentsAreReadIntoTheWarehouseAndArchived() {
			string exchange = Path.Combine(Folder, "xml");
			Directory.CreateDirectory(Path.Combine(exchange, "IN"));
			// The file is dropped as incoming.xml; the test expects it listed and archived under
			// its ИдФайл instead.
			File.WriteAllBytes(Path.Combine(exchange, "IN", "incoming.xml"), Cp1251.GetBytes(Upd("ON_NSCHFDOPPR_7", "55",
				"<ИдСв><СвИП ИННФЛ=\"500100732259\"><ФИО Фамилия=\"Петров\" Имя=\"Пётр\" Отчество=\"Петрович\"/></СвИП></ИдСв>", ("", "Сыр Российский", 3, 400))));
			var shown = new List<string>();
			Start("Импорт из XML", exchange, form => {
				Click(form, "btnRefresh");
				ListView list = Find<ListView>(form, "lvDocuments");
				// Column 2 shows the seller's name, built here from the sole trader's name parts.
				shown.Add(string.Join(",", list.Items.Cast<ListViewItem>().Select(i => i.SubItems[2].Text)));
				list.Items[0].Selected = true;
				Click(form, "btnImport");
				shown.Add(Find<Label>(form, "lblStatus").Text.Split(':')[0]);
				Find<TextBox>(form, "tbCode").Text = "0104600439931287215Pq2rS";
				Click(form, "btnCheckCode");
				shown.Add(Find<Label>(form, "lblStatus").Text);
				Click(form, "btnArchive");
				form.Close();
			});
			Assert.Equal(new[] { "Петров Пётр Петрович", "Документ 55 загружен", "Block: 2" }, shown);
			// Import and archive must empty IN; the archived file may sit in a subfolder, hence
			// AllDirectories.
			Assert.Empty(Directory.GetFiles(Path.Combine(exchange, "IN")));
			Assert.Equal("ON_NSCHFDOPPR_7.xml", Path.GetFileName(Directory.GetFiles(Path.Combine(exchange, "Archive", "IN"), "*", SearchOption.AllDirectories).Single()));
			using (Database db = Open())
				Assert.Equal("Сыр Российский 3 400 Петров Пётр Петрович", string.Join(" ", db.ExecuteDataset("SELECT g.Name, o.Qtty, o.PriceIn, p.Company FROM operations o " +
					"JOIN goods g ON g.ID = o.GoodID JOIN partners p ON p.ID = o.PartnerID WHERE p.Bulstat = '500100732259'").Tables[0].Rows[0].ItemArray));
		}

		/// <summary>Each start type starts the connector with its timers and stops it when its window closes.</summary>
		[Fact]
		public void EachStartTypeStartsAndStops() {
			// An empty exchange folder, so no documents are found at any start.
			string exchange = Path.Combine(Folder, "empty");
			Directory.CreateDirectory(exchange);
			foreach (string type in new[] { "AutoStart", "OnSet", "Disabled", "Time", "DateTime" }) {
				// Counts existing lines so only those written by this start are checked; the log
				// file may not exist before the first write.
				int logged = File.Exists(Logger.LogFileName) ? File.ReadAllLines(Logger.LogFileName).Length : 0;
				// Closing the form at once is what stops the server, and both data directions get
				// the same start type.
				DeviceServer server = Start("Импорт из XML", exchange, form => form.Close(), ("StartTypeGetData", type), ("StartTypeSendData", type));
				string[] log = File.ReadAllLines(Logger.LogFileName).Skip(logged).ToArray();
				Assert.False(server.Started, type);
				// Exactly one Stopped line per start: the server must stop once, not twice.
				Assert.Single(log, l => l.EndsWith("Stopped"));
				Assert.DoesNotContain(log, l => l.Contains("Exception"));
			}
		}

		/// <summary>
		/// The folder's files as the XML client reads them: a TORG-12 (its header's number and date), a
		/// buyer's title and a file that is no UPD are set aside as "Corrupted".
		/// </summary>
		[Fact]
		public void FolderFilesAreReadByTheirKind() {
			// ExchangeFolderIN is joined with file names by plain concatenation below, so it is
			// expected to end with a separator.
			Common.ExchangeFolder = Path.Combine(Folder, "kinds");
			Directory.CreateDirectory(Common.ExchangeFolderIN);
			string seller = "<СвПрод><ИдСв><СвЮЛУч НаимОрг=\"ООО Опт\" ИННЮЛ=\"5001000002\" КПП=\"500101001\"/></ИдСв></СвПрод>";
			// A TORG-12 (KND 1175010) whose header number and date, seller and totals should
			// appear in the listed document.
			File.WriteAllBytes(Common.ExchangeFolderIN + "a.xml", Cp1251.GetBytes("<Файл ИдФайл=\"TORG_1\"><СвУчДокОбор ИдОтпр=\"S\"/><Документ КНД=\"1175010\"><СвТНО><ТН><РеквТН НомТН=\"77\" ДатаТН=\"01.02.2026\"/>" +
				$"<Участники>{seller}</Участники></ТН><ТаблТН><Всего СтУчНДС=\"120\" СумНДС=\"20\"/></ТаблТН></СвТНО></Документ></Файл>"));
			// Holds only a buyer's title, so it is set aside.
			File.WriteAllBytes(Common.ExchangeFolderIN + "b.xml", Cp1251.GetBytes("<Файл ИдФайл=\"BUYER_1\"><ИнфПок/></Файл>"));
			// Written in the default encoding and without a Файл root, so it is not read as a
			// document.
			File.WriteAllText(Common.ExchangeFolderIN + "c.xml", "<Order/>");
			// Result blocks on the task, and the cast assumes the task returns a List.
			var docs = (List<DocumentModel>)new XMLClient().GetAllDocumentsByEventsList(EDocumentStatus.All, false, DateTime.Today, DateTime.Today).Result;
			Assert.Equal("DP_TOVTORGPR 77 2026-02-01 ООО Опт 5001000002 120 20", string.Join(" ", docs.Select(d => $"{d.Type} {d.Acct} {d.Created:yyyy-MM-dd} {d.Invoice.Seller.Name} {d.Invoice.Seller.Inn} {d.Invoice.Sum} {d.Invoice.Vat}")));
			// Ordinal order puts upper-case C before T. The TORG file is renamed to its ИдФайл,
			// and the two set-aside files get a Corrupted prefix.
			Assert.Equal(new[] { "CorruptedBUYER_1.xml", "Corruptedc.xml", "TORG_1.xml" }, Directory.GetFiles(Common.ExchangeFolderIN).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal));
		}

		[Fact]
		public void AmountsAreReadWithEitherSeparatorAndTheThreadKeepsItsCulture() {
			// Both cultures are saved and restored in finally so later tests on this thread keep
			// theirs.
			CultureInfo culture = Thread.CurrentThread.CurrentCulture, uiCulture = Thread.CurrentThread.CurrentUICulture;
			try {
				// bg-BG uses a comma as its decimal separator, so a plain culture-based parse of
				// "1.5" would not give 1.5.
				Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = new CultureInfo("bg-BG");
				Assert.Equal((1.5m, 2.25m), (DigitalConverter.ToDecimal("1.5", "0.00"), DigitalConverter.ToDecimal("2,25", "0.00")));
				// Parsing must not leave the thread's culture changed.
				Assert.Equal(",", Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator);
				// Written with the UI culture's comma, read back with it too.
				Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
				Assert.Equal(1.5m, DigitalConverter.ToDecimal("1.5", "0.00"));
			} finally {
				Thread.CurrentThread.CurrentCulture = culture;
				Thread.CurrentThread.CurrentUICulture = uiCulture;
			}
		}
	}
}
