// Stand-in for the DeviceManager COM library (fiscal printers, customer displays, scales).
// There is no COM here: this managed class takes the ProgId "DeviceManager.FPMain" and keeps
// everything it is sent in memory (Sent), so that callers and tests can see what a device got.
// A device is set up as a section of the Device Test Tool's settings file (SaveSettings, read back
// by LoadSettings); a device opened so also writes what it is sent to "<section>.txt" in
// ParentAppPath.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace DeviceManager {
	public enum eDeviceTypes { FiscalPrinter = 0, Display = 1, Scale = 2 }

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
	}

	public class FPScriptInfo : _FPScriptInfo {
		public string FMID { get; set; } = "";
		public string UniqueSaleNumber { get; set; } = "";
	}

	/// <summary>The library's texts, read from its dictionary file.</summary>
	public class FPResManager {
		public string DictionaryFile { get; set; } = "";
	}

	[ProgId("DeviceManager.FPMain")]
	public class FPMainClass {
		/// <summary>Every call the device got, as "Command|arg|arg…".</summary>
		public readonly List<string> Sent = new List<string>();
		/// <summary>Quantity the scale answers with.</summary>
		public double ScaleWeight;
		private int receiptCounter;

		public object Device { get; set; } = new FPDeviceItem { ID = 1, Driver = "FPStandIn" };
		public object ScriptInfo { get; set; } = new FPScriptInfo();
		public bool IsConnected { get; set; } = true;
		public string Serial { get; set; } = "";
		public string IP { get; set; } = "127.0.0.1";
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

		/// <summary>Stores the current device under section in the settings file.</summary>
		public void SaveSettings(string file, string section) {
			XDocument settings = File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement("DeviceTestTool"));
			settings.Root.Elements("Device").Where(d => (string)d.Attribute("Section") == section).Remove();
			var item = (_FPDeviceItem)Device;
			settings.Root.Add(new XElement("Device", new XAttribute("Section", section), new XAttribute("ID", item.ID),
				new XAttribute("Driver", item.Driver), new XAttribute("IP", IP ?? ""), new XAttribute("Serial", Serial ?? "")));
			settings.Save(file);
		}

		public void ReceiptNew() => Record("ReceiptNew");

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

		public double ScaleGetQuantity(double price, string description) {
			Record("ScaleGetQuantity", price, description);
			return ScaleWeight;
		}
	}
}
