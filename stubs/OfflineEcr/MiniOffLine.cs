// Stand-in for the Drarovo Mini ECR and its offline driver (COM Mini_OffOLE.OffLine, interface
// IOffLine). There is no COM or register here: this managed class takes the ProgId
// "Mini_OffOLE.OffLine" and keeps, for each serial port, the register's PLU table with what has
// been sold and refunded of each PLU since it was programmed, in the file "mini-<port>.txt" of
// the registers' folder (T400.FileOf): read when a session opens, written when it closes. A line
// per PLU: article;code;price;quantity;department;tax group;sale1;sold quantity;sold sum;refunded
// quantity;refunded sum;name, numbers with a '.'. A sale or refund is rung up by adding to its
// PLU's quantity and sum.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Mini_OffOLE {
	[ProgId("Mini_OffOLE.OffLine")]
	public class OffLine : IOffLine {
		public class Plu {
			public string GoodsCode, Name;
			public double Price, Quantity, SoldQuantity, SoldSum, RefundedQuantity, RefundedSum;
			public int Dep, TaxGroup, Sale1;
		}

		private SortedDictionary<int, Plu> register;
		private int port;
		private string file;

		public int LastErr { get; private set; }

		/// <summary>Opens the register on the port: its PLUs are read from its file.</summary>
		public bool OpenSes_(int ncom, int rate, string EcrModel, string EcrVers) {
			port = ncom;
			file = OfflineEcr.T400.FileOf("mini", ncom);
			register = new SortedDictionary<int, Plu>();
			foreach (string[] f in File.Exists(file) ? File.ReadAllLines(file).Select(l => l.Split(new[] { ';' }, 12)) : new string[0][])
				register[int.Parse(f[0])] = new Plu { GoodsCode = f[1], Price = Number(f[2]), Quantity = Number(f[3]), Dep = int.Parse(f[4]), TaxGroup = int.Parse(f[5]),
					Sale1 = int.Parse(f[6]), SoldQuantity = Number(f[7]), SoldSum = Number(f[8]), RefundedQuantity = Number(f[9]), RefundedSum = Number(f[10]), Name = f[11] };
			return true;
		}

		private static double Number(string text) => double.Parse(text, CultureInfo.InvariantCulture);

		/// <summary>Closes the session: the PLUs are written back to the register's file.</summary>
		public bool CloseSes_(string EcrModel, string EcrVers) {
			Directory.CreateDirectory(Path.GetDirectoryName(file));
			File.WriteAllLines(file, register.Select(p => FormattableString.Invariant(
				$"{p.Key};{p.Value.GoodsCode};{p.Value.Price};{p.Value.Quantity};{p.Value.Dep};{p.Value.TaxGroup};{p.Value.Sale1};{p.Value.SoldQuantity};{p.Value.SoldSum};{p.Value.RefundedQuantity};{p.Value.RefundedSum};{p.Value.Name}")));
			return true;
		}

		public bool DelAllGds_() {
			register.Clear();
			return true;
		}

		public bool SetGoods_(int Artic, string GoodsCode, string Name, double Price, double Quantity, int Dep, int TaxGroup, int Sale1) {
			register[Artic] = new Plu { GoodsCode = GoodsCode, Name = Name, Price = Price, Quantity = Quantity, Dep = Dep, TaxGroup = TaxGroup, Sale1 = Sale1 };
			return true;
		}

		/// <summary>The PLU of the article Number with its sale and refund totals; false (LastErr 1) when there is none.</summary>
		public bool GetGoods_(string Number, int Next, out int Artic, out string GoodsCode, out string Name, out double Price, out double Quantity, out int Dep,
			out int TaxGroup, out double Qnt_Sale, out double Sum_Sale, out double Qnt_Disburse, out double Sum_Disburse, out int Sale1) {
			int.TryParse(Number, out Artic);
			register.TryGetValue(Artic, out Plu plu);
			LastErr = plu == null ? 1 : 0;
			plu = plu ?? new Plu();
			(GoodsCode, Name, Price, Quantity, Dep, TaxGroup, Sale1) = (plu.GoodsCode, plu.Name, plu.Price, plu.Quantity, plu.Dep, plu.TaxGroup, plu.Sale1);
			(Qnt_Sale, Sum_Sale, Qnt_Disburse, Sum_Disburse) = (plu.SoldQuantity, plu.SoldSum, plu.RefundedQuantity, plu.RefundedSum);
			return LastErr == 0;
		}

		/// <summary>The register's number, from its port.</summary>
		public string GetEcrNumber_() => "DM" + port.ToString("D6");
	}
}
