// Stand-in for the Drarovo Mini ECR and its offline driver (COM Mini_OffOLE.OffLine, interface
// IOffLine). There is no COM or register here: this managed class takes the ProgId
// "Mini_OffOLE.OffLine" and keeps, for each serial port, the register's PLU table with what has
// been sold and refunded of each PLU (Sell, Refund) since it was programmed.
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Mini_OffOLE {
	[ProgId("Mini_OffOLE.OffLine")]
	public class OffLine : IOffLine {
		public class Plu {
			public string GoodsCode, Name;
			public double Price, Quantity, SoldQuantity, SoldSum, RefundedQuantity, RefundedSum;
			public int Dep, TaxGroup, Sale1;
		}

		/// <summary>The registers by serial port: their PLUs by article number.</summary>
		public static readonly Dictionary<int, SortedDictionary<int, Plu>> Registers = new Dictionary<int, SortedDictionary<int, Plu>>();

		private SortedDictionary<int, Plu> register;
		private int port;

		public int LastErr { get; private set; }

		public bool OpenSes_(int ncom, int rate, string EcrModel, string EcrVers) {
			lock (Registers)
				if (!Registers.TryGetValue(ncom, out register))
					Registers[ncom] = register = new SortedDictionary<int, Plu>();
			port = ncom;
			return true;
		}

		public bool CloseSes_(string EcrModel, string EcrVers) => true;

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

		/// <summary>A sale of a PLU on the register of a port.</summary>
		public static void Sell(int port, int artic, double quantity) {
			Plu plu = Registers[port][artic];
			plu.SoldQuantity += quantity;
			plu.SoldSum += quantity * plu.Price;
		}

		public static void Refund(int port, int artic, double quantity) {
			Plu plu = Registers[port][artic];
			plu.RefundedQuantity += quantity;
			plu.RefundedSum += quantity * plu.Price;
		}
	}
}
