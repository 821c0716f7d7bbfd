// Stand-in for the Drarovo Mini-T400 ECR and its driver (COM ecrmini.t400, CLSID
// CCC213E0-B747-4FFC-9F45-30BC87ECB16E). There is no COM or register here: this managed class
// takes that CLSID and answers t400me's text commands (open_port, del_plu, add_plu, get_plu_info,
// close_port) on the PLU table it keeps for each serial port, in the file "t400-<port>.txt" of
// the registers' folder ($OFFLINE_ECR_STANDIN_DIR, default "offline-ecr" in the temp folder):
// read by open_port, written by close_port. A line per PLU, as get_plu_info answers it: its
// add_plu fields, the last its count, which goes down with each sale. Numbers go with a '.', flags
// as 0 or 1; a command it can't read is answered "-1", the others "0".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace OfflineEcr {
	[Guid("CCC213E0-B747-4FFC-9F45-30BC87ECB16E"), ProgId("ecrmini.t400")]
	public class T400 : ecrmini.t400 {
		/// <summary>The file of a register (model) on a port in the registers' folder.</summary>
		public static string FileOf(string model, int port) => Path.Combine(Environment.GetEnvironmentVariable("OFFLINE_ECR_STANDIN_DIR") ??
			Path.Combine(Path.GetTempPath(), "offline-ecr"), model + "-" + port + ".txt");

		/// <summary>The open register's PLUs by number, each as get_plu_info answers it.</summary>
		private SortedDictionary<int, string> register;
		private string file;

		public void t400me(ref string command) {
			string[] f = command.Split(';');
			try {
				switch (f[0]) {
					case "open_port":
						file = FileOf("t400", int.Parse(f[1]));
						register = new SortedDictionary<int, string>();
						foreach (string line in File.Exists(file) ? File.ReadAllLines(file) : new string[0])
							register[int.Parse(line.Split(';')[0])] = line;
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
						if (register != null) {
							Directory.CreateDirectory(Path.GetDirectoryName(file));
							File.WriteAllLines(file, register.Values);
						}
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
	}
}
