using System;
using System.IO;
using System.Drawing.Printing;
using System.IO.Ports;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Common {
	/// <summary>The languages of the settings dialog: the same numbers as TLanguage.</summary>
	public enum GlobalLanguage {
		Bulgarian = 0, English = 1, Russian = 2, German = 3, EnglishUS = 4, Turkish = 5, Albanian = 6, Serbian = 7,
		Romanian = 8, Greek = 9, Armenia = 10, Georgian = 11, Latvian = 12, Polish = 13, Spanish = 14, Ukrainian = 15,
		Finnish = 16, Arabic = 17, Turkmen = 18,
	}

	/// <summary>
	/// The shared module of Warehouse Pro: the enums every part uses (one enum a thing, with every
	/// spelling the parts write; spellings of one thing share one value) and small helpers.
	/// </summary>
	[StandardModule]
	public static class CommonModule {
		/// <summary>Database engine of the warehouse, and (from None on) the user's permission level.</summary>
		public enum TDBAccessType {
			Access = 0,
			MSDE = 1, SQLDE = 1,
			MySql = 2, MySQL = 2,
			MSSQL = 3, SQLServer = 3, OleDb = 3, Files = 3,
			SQLite = 4,
			None = 10, Administrator = 11, Supervisor = 12, User = 13, ReadOnly = 14,
		}

		/// <summary>The numbers are those of the settings dialog's country list.</summary>
		public enum TCountry {
			Bulgaria = 0, BG = 0,
			Russia = 1, RU = 1, ctRussia = 1,
			Kenya = 2, cnKenya = 2,
			Romania = 3, RO = 3,
			Malta = 4, Greece = 5, Cyprus = 6,
			Kazakhstan = 7, Kazahstan = 7,
			Moldova = 8,
			Belarus = 9, Belorus = 9, ctBelarus = 9,
			USA = 10, ctUSA = 10,
			Canada = 11, ctCanada = 11,
			Armenia = 12, Georgia = 13, Spain = 14, Mexico = 15, Austria = 16, Ukraine = 17, Tanzania = 18,
			SouthAfrica = 19, SA = 19,
			Rwanda = 20, cnRwanda = 20,
			Germany = 21, Turkey = 22, Azerbaijan = 23, Poland = 24,
			Zambia = 25, cnZambia = 25,
			UK = 26, GB = 26, ctUK = 26,
			UAE = 27, UEmirates = 27, UnitedArabEmirates = 27, Dubai = 27,
			Latvia = 28, Oman = 29, Cuba = 30, Finland = 31, Kyrgyzstan = 32,
			SaudiArabia = 33, Saudi_Arabia = 33,
			Turkmenistan = 34, Universal = 35, Kuwait = 36,
			Bahrain = 37, Bahrein = 37,
			Nigeria = 38, Uzbekistan = 39, Uganda = 40, Malawi = 41, Ireland = 42, Zimbabwe = 43, Namibia = 44,
			CS = 45, ctCustom = 45,
			Afghanistan = 46, Argentina = 47, Australia = 48, Estonia = 49, Italy = 50, Macedonia = 51,
			Netherlands = 52, Philippines = 53, Portugal = 54, Series = 55,
		}

		/// <summary>The same numbers as GlobalLanguage.</summary>
		public enum TLanguage {
			NotSpecified = -1,
			Bulgarian = 0,
			English = 1, UK = 1, laEnglish = 1,
			Russian = 2, ruRussia = 2,
			German = 3, deDeutschland = 3,
			EnglishUS = 4, enUS = 4,
			Turkish = 5, trTurkey = 5,
			Albanian = 6, sqAlbanian = 6,
			Serbian = 7, srSerbian = 7,
			Romanian = 8, roRomanian = 8,
			Greek = 9, elGreek = 9,
			Armenian = 10, Georgian = 11, Latvian = 12, Polish = 13, Spanish = 14, Ukrainian = 15,
			Finnish = 16, Arabic = 17, Turkmen = 18, Estonian = 19,
			Belorussian = 20, laBelorussian = 20,
		}

		/// <summary>Operation types: the ID of table operationtype and operations.OperType.</summary>
		public enum TOperType {
			otDelivery = 1, Delivery = 1,
			otSale = 2, Sale = 2,
			otGoodsWriteOff = 3, otWaste = 4, otRevaluation = 5,
			otTransferSend = 6, otTransferSendOut = 7,
			otDeliveryBack = 8, otProduction = 9, otProduction2 = 10,
			otDeliveryConsig = 11, otOrder = 12, otOffer = 13, Group_Invoice = 14, otInvoice = 14,
			otDeliveryBackConsig = 15, otDeliveryProductionFromStock = 16, otDeliveryConsigAcct = 17,
			otProductionConsigAcct = 18, Order = 19, otClientOrder = 19,
			otProductionConsigAcct2 = 20, otComplexProduction = 21, otComplexProductionConsigAcct = 22,
			otGivingConsig = 23, otGetReturnConsig = 24, otAdvancePayment = 25,
			otReceivedDebitNote = 26, otReceivedCreditNote = 27, otDebitNote = 28, CreditNote = 29, otCreditNote = 29,
			Cash = 34, otReturn = 34,
		}

		/// <summary>A good of the warehouse (a row of goods); DisplayName is the name printed on documents (Name2).</summary>
		public struct TGood {
			public int ID, GroupID, VATGroupID;
			public GoodType Type;
			public string Code, Name, DisplayName, Measure1, Measure2, BarCode1, BarCode2, BarCode3, Catalog1, Catalog2, Catalog3, Description;
			/// <summary>The good's selling price: its price of the price group that Goods.DisplayPriceGroup names.</summary>
			public double PriceOut;
			public double Ratio, PriceIn, PriceOut1, PriceOut2, PriceOut3, PriceOut4, PriceOut5, PriceOut6, PriceOut7, PriceOut8, PriceOut9, PriceOut10;
			public double MinQtty, NominalQtty, VATValue, Qtty;
			public bool IsRecipe, IsVeryUsed, Discontinued;
		}

		/// <summary>A partner of the warehouse; the Display fields are the names printed on documents (the "2" columns).</summary>
		public class TPartner {
			public int ID, GroupID;
			public GoodPriceGroup PriceGroup;
			public PartnerType Type;
			/// <summary>The text the partner is searched by (not saved).</summary>
			public string Search = "";
			public string Code = "", Company = "", DisplayCompany = "", MOL = "", DisplayMOL = "", City = "", DisplayCity = "",
				Address = "", DisplayAddress = "", Phone = "", DisplayPhone = "", Fax = "", email = "", TaxNo = "", Bulstat = "",
				BankName = "", BankCode = "", BankAcct = "", BankVATAcct = "", CardNumber = "", Note1 = "", Note2 = "";
			public double Discount;
			public bool IsVeryUsed, Disabled;
		}

		/// <summary>A location (store, shop) of the warehouse.</summary>
		public class TObject {
			public int ID, GroupID;
			/// <summary>The location's price group: group n sells at PriceOut(n + 1).</summary>
			public int PriceGroup;
			public string Code = "", Name = "";
		}

		/// <summary>A user of the warehouse.</summary>
		public class TUser {
			public int ID, GroupID, UserLevel;
			public string Code = "", Name = "";
		}

		/// <summary>A VAT group of the warehouse (a row of vatgroups).</summary>
		public class TVATGroup {
			public int ID;
			public string Code = "";
		}

		/// <summary>The kind of a partner (partners.Type).</summary>
		public enum PartnerType { Client = 0, Customer = 0, ctRetailBuyer = 0 }

		/// <summary>The kind of a good (goods.Type).</summary>
		public enum GoodType { Normal = 0, Product = 0 }

		/// <summary>A partner's price group (partners.PriceGroup): group n sells at PriceOut(n + 1).</summary>
		public enum GoodPriceGroup { PriceOut1 = 0, miPriceGroup1 = 0, pgLevel1 = 0 }

		/// <summary>The payment types as paymenttypes numbers them.</summary>
		public enum TPaymentType { Cash = 1, ptCashSumUp = 1, ptBank = 2, ptBankSumUp = 2 }


		/// <summary>How a price revaluation changes the target price (by an amount, a factor or a percent).</summary>
		public enum TRevaluation { SubtractAtFixedAmount = 0, AddAtFixedAmount = 1, MulInReverse = 2, Mul = 3, IncIn = 4, DecIn = 5, MulPerc = 6 }

		/// <summary>A goods group chosen in the groups tree: its ID (negative for a deleted group) and its tree code.</summary>
		public class TGroupResult {
			public int ID;
			public string Code = "";
		}

		/// <summary>
		/// documents.DocumentType of a document: a plain saved one is 0 (what the imports write),
		/// a part of a group invoice, an annulled one, or an OSS sale (EU One-Stop-Shop VAT,
		/// for partners whose Note2 starts with "OSS=").
		/// </summary>
		public enum TOperStatus { osSaved = 0, osGroupPart = 1, osDeleted = -1 }
		public enum TDocumentType { dtStandart = 0, dtOSS = 2 }
		public enum TGroupPayment { None = 0, ByDocument = 1, ByPartner = 2 }
		public enum TDocStyles { Standard = 0, Extended = 1 }
		public enum PrintAction { DontAnything = 0, DontPrint = 1, Print = 2, PrintPreview = 3 }
		public enum PrintResult { OK = 0, Failed = 1, Skipped = 2 }
		/// <summary>ECRReceipts.ReceiptType.</summary>
		public enum ReceiptTypes { FiscalReceipt = 0, Refund = 1, NonFiscalReceipt = 2, Invoice = 3, CreditNote = 4, Storno = 8 }

		private static string applicationDataPath;

		/// <summary>
		/// The folder of the program's data (App.config and the like):
		/// %AppData%\Telbebex\Warehouse Pro, or the folder the TELBEBEX_DATA variable names.
		/// </summary>
		public static string GetApplicationDataPath() {
			if (applicationDataPath == null) {
				string path = Environment.GetEnvironmentVariable("TELBEBEX_DATA");
				if (string.IsNullOrEmpty(path))
					path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Telbebex", "Warehouse Pro");
				Directory.CreateDirectory(path);
				applicationDataPath = path;
			}
			return applicationDataPath;
		}

		/// <summary>The operation type's name in the user's language (texts strOperType&lt;number&gt;).</summary>
		public static string GetOperationName(TOperType operType) => Resources.Dictionary.GetResource("strOperType" + (int)operType);

		/// <summary>
		/// The step between two IDs the database gives one after another: MySQL's
		/// auto_increment_increment, 1 for MS SQL Server's IDENTITY(1,1) and Access.
		/// </summary>
		public static int GetAutoIncrementOffset(Data.Database database) {
			if (database.DatabaseType != Data.Database.DatabaseTypes.MYSQL) return 1;
			return System.Convert.ToInt32(database.ExecuteScalar("SELECT @@auto_increment_increment"));
		}

		/// <summary>Rounds half away from zero, as amounts on documents are rounded.</summary>
		public static double MIRound(double value, int digits) => Math.Round(value, digits, MidpointRounding.AwayFromZero);
		public static decimal MIRound(decimal value, int digits) => Math.Round(value, digits, MidpointRounding.AwayFromZero);

		/// <summary>Progress of a long job in percent; -1 hides it. The main window listens.</summary>
		public static event Action<double> MDIPercentChanged;
		public static void SetMDIPercent(double percent) => MDIPercentChanged?.Invoke(percent);

		/// <summary>An object as XML text.</summary>
		public static string XMLSerialize<T>(T value) {
			using (var writer = new StringWriter()) {
				new XmlSerializer(typeof(T)).Serialize(writer, value);
				return writer.ToString();
			}
		}

		/// <summary>An object from XML text; empty or unreadable text gives a new object.</summary>
		public static T XMLDeserialize<T>(string xml) where T : new() {
			if (string.IsNullOrWhiteSpace(xml)) return new T();
			try {
				using (var reader = new StringReader(xml))
					return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
			} catch (InvalidOperationException) {
				return new T();
			}
		}

		/// <summary>Text for the main window's status bar. The main window listens.</summary>
		public static event Action<string> MDIStatusChanged;
		public static void SetMDIStatus(string text) => MDIStatusChanged?.Invoke(text);

		/// <summary>Shows the wait cursor while a long job runs.</summary>
		public static void Busy(bool busy) => Cursor.Current = busy ? Cursors.WaitCursor : Cursors.Default;

		public static void DoEvents() => Application.DoEvents();

		public static bool IsNullOrWhiteSpace(string text) => string.IsNullOrWhiteSpace(text);

		/// <summary>The DeviceManager library's country for a Warehouse Pro country.</summary>
		public static int GetDeviceManagerCountryID(TCountry country) {
			switch (country) {
				case TCountry.Bulgaria: return (int)DeviceManagerSettings.CommonEnums.TCountry.Bulgaria;
				case TCountry.Russia: return (int)DeviceManagerSettings.CommonEnums.TCountry.Russia;
				case TCountry.Kenya: return (int)DeviceManagerSettings.CommonEnums.TCountry.Kenya;
				case TCountry.Romania: return (int)DeviceManagerSettings.CommonEnums.TCountry.Romania;
				default: return (int)DeviceManagerSettings.CommonEnums.TCountry.Other;
			}
		}

		/// <summary>Whether the machine has a printer to print on.</summary>
		public static bool IsPrinterAvailable() => PrinterSettings.InstalledPrinters.Count > 0;

		/// <summary>The language of a two-letter ISO code ("bg", "de" …); English when there is none.</summary>
		public static TLanguage GetLanguageByTwoLetterISOLanguageName(string isoName) {
			switch ((isoName ?? string.Empty).ToLowerInvariant()) {
				case "bg": return TLanguage.Bulgarian;
				case "ru": return TLanguage.Russian;
				case "de": return TLanguage.German;
				case "tr": return TLanguage.Turkish;
				case "sq": return TLanguage.Albanian;
				case "sr": return TLanguage.Serbian;
				case "ro": return TLanguage.Romanian;
				case "el": return TLanguage.Greek;
				case "hy": return TLanguage.Armenian;
				case "ka": return TLanguage.Georgian;
				case "lv": return TLanguage.Latvian;
				case "pl": return TLanguage.Polish;
				case "es": return TLanguage.Spanish;
				case "uk": return TLanguage.Ukrainian;
				case "fi": return TLanguage.Finnish;
				case "ar": return TLanguage.Arabic;
				case "tk": return TLanguage.Turkmen;
				case "et": return TLanguage.Estonian;
				case "be": return TLanguage.Belorussian;
				default: return TLanguage.English;
			}
		}

		public static string[] GetSortedPortNames {
			get {
				string[] names = SerialPort.GetPortNames();
				Array.Sort(names, StringComparer.OrdinalIgnoreCase);
				return names;
			}
		}
	}
}
