// Stand-in for the DeviceManager COM library (fiscal printers, customer displays, scales).
// There is no COM here: this managed class takes the ProgId "DeviceManager.FPMain" and keeps
// everything it is sent in memory (Sent), so that callers and tests can see what a device got.
// A device is set up as a section of the Device Test Tool's settings file (SaveSettings, read back
// by LoadSettings); a device set up or opened so also writes what it is sent to "<section>.txt" in
// ParentAppPath, and its scale answers the weight written in "<section>.weight" there (0 when
// there is none). The library's drivers (AvailableDevices) are a fiscal printer, a display and two
// scales. FPResManager takes the ProgId "DeviceManager.FPResManager".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace DeviceManager {
	/// <summary>The kinds of the drivers, numbered as the library reports them (scales are 3).</summary>
	public enum eDeviceTypes { FiscalPrinter = 0, Display = 1, Scale = 3 }

	public interface _FPDeviceItem {
		int ID { get; }
		string Driver { get; }
	}

	public interface _FPScriptInfo {
		string FMID { get; }
		string UniqueSaleNumber { get; }
	}

	public class FPDeviceItem : _FPDeviceItem {
		public int ID { get; set; }
		public string Driver { get; set; } = "";
		public eDeviceTypes DeviceType { get; set; }
		/// <summary>The settings the driver takes, as tags ("&lt;Port&gt;&lt;BaudRate&gt;").</summary>
		public string ActiveProperties { get; set; } = "";
	}

	public class FPScriptInfo : _FPScriptInfo {
		public string FMID { get; set; } = "";
		public string UniqueSaleNumber { get; set; } = "";
	}

	/// <summary>The library's texts, read from its dictionary file.</summary>
	[ProgId("DeviceManager.FPResManager")]
	public class FPResManager {
		public string DictionaryFile { get; set; } = "";
	}

	[ProgId("DeviceManager.FPMain")]
	public class FPMainClass {
		/// <summary>Every call the device got, as "Command|arg|arg…".</summary>
		public readonly List<string> Sent = new List<string>();
		private int receiptCounter;

		private static readonly FPDeviceItem[] Drivers = {
			new FPDeviceItem { ID = 1, Driver = "FPStandIn", DeviceType = eDeviceTypes.FiscalPrinter, ActiveProperties = "<Port><BaudRate><Operator><Password>" },
			new FPDeviceItem { ID = 2, Driver = "DisplayStandIn", DeviceType = eDeviceTypes.Display, ActiveProperties = "<Port><BaudRate>" },
			new FPDeviceItem { ID = 3, Driver = "ScaleStandIn TCP/IP", DeviceType = eDeviceTypes.Scale, ActiveProperties = "<IP><IPPort>" },
			new FPDeviceItem { ID = 4, Driver = "ScaleStandIn RS-232", DeviceType = eDeviceTypes.Scale, ActiveProperties = "<Port><BaudRate>" },
		};

		public int DevicesCount => Drivers.Length;
		public FPDeviceItem AvailableDevices(int index) => Drivers[index];
		/// <summary>The current Device's driver and the settings it takes.</summary>
		public string DeviceName => (Device as FPDeviceItem)?.Driver ?? "";
		public string ActiveProperties => (Device as FPDeviceItem)?.ActiveProperties ?? "";
		public string Version => GetType().Assembly.GetName().Version.ToString();

		public object Device { get; set; } = new FPDeviceItem { ID = 1, Driver = "FPStandIn" };
		public object ScriptInfo { get; set; } = new FPScriptInfo();
		public bool IsConnected { get; set; } = true;
		public string Serial { get; set; } = "";
		public string IP { get; set; } = "127.0.0.1";
		public short IPPort { get; set; }
		public int Port { get; set; }
		public int BaudRate { get; set; }
		public string Operator { get; set; } = "";
		public string Password { get; set; } = "";
		public bool PortMonitor { get; set; }
		public bool NoErrorsHandling { get; set; }
		public int State { get; set; }
		public int NonFiscalSymbols { get; set; } = 32;
		public int DisplaySymbols { get; set; } = 20;
		public int ReceiptID { get; private set; }
		public DateTime ReceiptDate { get; private set; }
		public string ECRID { get; set; } = "";

		public string ParentAppPath { get; set; } = "";
		public int country { get; set; }
		public FPResManager ResourceManager { get; } = new FPResManager();
		private string recordFile;

		private void Record(string command, params object[] args) {
			var parts = new List<string> { command };
			foreach (var a in args) parts.Add(Convert.ToString(a, CultureInfo.InvariantCulture));
			Sent.Add(string.Join("|", parts));
			if (recordFile != null) File.AppendAllText(recordFile, Sent[Sent.Count - 1] + Environment.NewLine);
		}

		/// <summary>Opens the device set up under section in the settings file; false when there is none.</summary>
		public bool LoadSettings(string file, string section) {
			XElement device = File.Exists(file) ? XDocument.Load(file).Root.Elements("Device").FirstOrDefault(d => (string)d.Attribute("Section") == section) : null;
			if (device == null) return false;
			Device = new FPDeviceItem { ID = (int)device.Attribute("ID"), Driver = (string)device.Attribute("Driver") };
			IP = (string)device.Attribute("IP") ?? "";
			Serial = (string)device.Attribute("Serial") ?? "";
			recordFile = Path.Combine(ParentAppPath, section + ".txt");
			return true;
		}

		public void LoadSettings(ref string file, ref string section, ref short country) {
			this.country = country;
			LoadSettings(file, section);
		}

		public void set_ParentAppPath(ref string path) => ParentAppPath = path;
		public void set_PortMonitor(ref bool on) => PortMonitor = on;
		public void set_NoErrorsHandling(ref bool on) => NoErrorsHandling = on;

		/// <summary>Stores the current device under section in the settings file; it then writes what it is sent to "&lt;section&gt;.txt".</summary>
		public void SaveSettings(string file, string section) {
			XDocument settings = File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement("DeviceTestTool"));
			settings.Root.Elements("Device").Where(d => (string)d.Attribute("Section") == section).Remove();
			var item = (_FPDeviceItem)Device;
			settings.Root.Add(new XElement("Device", new XAttribute("Section", section), new XAttribute("ID", item.ID),
				new XAttribute("Driver", item.Driver), new XAttribute("IP", IP ?? ""), new XAttribute("Serial", Serial ?? "")));
			settings.Save(file);
			recordFile = Path.Combine(ParentAppPath, section + ".txt");
		}

		public void ReceiptNew() => Record("ReceiptNew");

		public void NonFiscalReceiptOpen() => Record("NonFiscalReceiptOpen");

		public void NonFiscalReceiptPrintItem(string code, string name, double price, double quantity, short taxGroup, double taxPercent,
			string description, ref double fixedVat, ref short itemType, ref string measure) =>
			Record("NonFiscalReceiptPrintItem", code, name, price, quantity, taxGroup, taxPercent, description, measure);

		public void NonFiscalReceiptPrintText(string text) => Record("NonFiscalReceiptPrintText", text);
		public void NonFiscalReceiptClose() => Record("NonFiscalReceiptClose");
		public void TestNonFiscalPrintStandart() => Record("TestNonFiscalPrintStandart");

		public void ReceiptAddItem(string code, string name, double price, double quantity, string vatCode, double vatPercent,
			string description, double discount, double discountValue, double fixedVat, string measure, short labelType,
			string gtin, string identifier, string serial, string prefix, short itemType, short paymentType) =>
			Record("ReceiptAddItem", code, name, price, quantity, vatCode, vatPercent, description, labelType, itemType, paymentType);

		public void ReceiptAddText(string text) => Record("ReceiptAddText", text);

		public void ReceiptAddPayment(double amount, int paymentType, bool isAdvance, string text = "") {
			if (amount != 0 || isAdvance) Record("ReceiptAddPayment", amount, paymentType, isAdvance, text);
		}

		/// <summary>Prints the receipt: gives it the next number and returns the total sent.</summary>
		public double ReceiptPrint(bool advance, bool isReturn, bool cancel, double paidDifference, bool hasErrors, bool noPrint) {
			Record("ReceiptPrint", advance, isReturn, cancel, paidDifference);
			ReceiptID = ++receiptCounter;
			ReceiptDate = DateTime.Now;
			double total = 0;
			foreach (var line in Sent) {
				var p = line.Split('|');
				if (p[0] == "ReceiptAddItem") total += double.Parse(p[3], CultureInfo.InvariantCulture) * double.Parse(p[4], CultureInfo.InvariantCulture);
			}
			return total;
		}

		/// <summary>Lays out a line: "&lt;STRETCH&gt;" pads the text to width.</summary>
		public string DoScripting(string text, int width) {
			int at = text.IndexOf("<STRETCH>", StringComparison.Ordinal);
			if (at < 0) return text;
			string left = text.Substring(0, at), right = text.Substring(at + 9);
			return left + new string(' ', Math.Max(1, width - left.Length - right.Length)) + right;
		}

		public void DisplaySetText(string text) => Record("DisplaySetText", text);
		public void DisplayClearText() => Record("DisplayClearText");

		/// <summary>Programs one item (price in hundredths) into the scale.</summary>
		public void ScaleItemPrograming(string code, string name, int quantity, int price, string barcode, string description) =>
			Record("ScaleItemPrograming", code, name, quantity, price, barcode, description);

		/// <summary>The weight placed on the scale: the number in "&lt;section&gt;.weight" beside its record, 0 when there is none.</summary>
		public double ScaleGetQuantity(double price, string description) {
			Record("ScaleGetQuantity", price, description);
			string weight = Path.ChangeExtension(recordFile, ".weight");
			return File.Exists(weight) ? double.Parse(File.ReadAllText(weight), CultureInfo.InvariantCulture) : 0;
		}
	}
}
