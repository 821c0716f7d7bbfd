// Stand-in for the Drarovo Mini-T400 ECR and its driver (COM ecrmini.t400, CLSID
// CCC213E0-B747-4FFC-9F45-30BC87ECB16E). There is no COM or register here: this managed class
// takes that CLSID and answers t400me's text commands (open_port, del_plu, add_plu, get_plu_info,
// close_port) on the PLU table it keeps for each serial port. A PLU holds its add_plu fields, its
// count going down with each sale (Sell). Numbers go with a '.', flags as 0 or 1; a command it
// can't read is answered "-1", the others "0".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace OfflineEcr {
	[Guid("CCC213E0-B747-4FFC-9F45-30BC87ECB16E"), ProgId("ecrmini.t400")]
	public class T400 : ecrmini.t400 {
		/// <summary>The registers by serial port: their PLUs by number, each as get_plu_info answers it.</summary>
		public static readonly Dictionary<int, SortedDictionary<int, string>> Registers = new Dictionary<int, SortedDictionary<int, string>>();

		private SortedDictionary<int, string> register;

		public void t400me(ref string command) {
			string[] f = command.Split(';');
			try {
				switch (f[0]) {
					case "open_port":
						lock (Registers)
							if (!Registers.TryGetValue(int.Parse(f[1]), out register))
								Registers[int.Parse(f[1])] = register = new SortedDictionary<int, string>();
						break;
					case "del_plu":
						register.Clear();
						break;
					case "add_plu":
						register[int.Parse(f[1])] = string.Join(";", int.Parse(f[1]), int.Parse(f[2]), Flag(f[3]), Flag(f[4]), Flag(f[5]), Flag(f[6]), int.Parse(f[7]),
							Number(f[8]), f[9], f[10], Number(f[11]));
						break;
					case "get_plu_info":
						command = register[int.Parse(f[1])];
						return;
					case "close_port":
						register = null;
						break;
					default:
						throw new FormatException(f[0]);
				}
				command = "0";
			} catch (Exception) {
				command = "-1";
			}
		}

		private static string Flag(string text) => text == "0" || text == "1" ? text : throw new FormatException(text);
		private static string Number(string text) => decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);

		/// <summary>A sale on the register of a port: the PLU's count goes down by the quantity.</summary>
		public static void Sell(int port, int plu, decimal quantity) {
			string[] f = Registers[port][plu].Split(';');
			f[10] = (decimal.Parse(f[10], CultureInfo.InvariantCulture) - quantity).ToString(CultureInfo.InvariantCulture);
			Registers[port][plu] = string.Join(";", f);
		}
	}
}
