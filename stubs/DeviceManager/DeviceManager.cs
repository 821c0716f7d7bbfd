// Stand-in for the DeviceManager COM library (fiscal printers, customer displays, scales).
// There is no COM here: this managed class takes the ProgId "DeviceManager.FPMain" and keeps
// everything it is sent in memory (Sent), so that callers and tests can see what a device got.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;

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

		private void Record(string command, params object[] args) {
			var parts = new List<string> { command };
			foreach (var a in args) parts.Add(Convert.ToString(a, CultureInfo.InvariantCulture));
			Sent.Add(string.Join("|", parts));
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
