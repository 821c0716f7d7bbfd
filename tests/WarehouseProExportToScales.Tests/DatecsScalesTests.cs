/*
 * Runs the Datecs export server through Warehouse.Start against a stub scale folder and checks the
 * command log, the PLU and extra-message files it leaves, and the server message. The cases cover
 * the manual send, the choice of goods by group and usability, an address with no scale, and the
 * two timed start types, whose sends are awaited by polling.
 */
using System;
using System.IO;
using System.Linq;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.PropertyGridExt;
using TelbebexUtilityCenter.Managers;
using Xunit;

namespace WarehouseProExportToScales.Tests {
	/// <summary>023: the Datecs scales server, started by the Utility Center, sends to a scale of stubs/ElSdk.</summary>
	public class DatecsScalesTests {
		private const string Type = "WarehouseProExportToDatecsScales.WarehouseProExportToDatecsScales";

		/// <summary>
		/// Holds the five settings every case here needs; tests append extras such as BoolOption1
		/// or the send times.
		/// </summary>
		private static (string, string)[] Settings(string startType, string ip, string groups, string usability = "AndNonUsedAndVeryUsed") => new[] {
			("AutoStart", "True"), ("StartTypeSendData", startType), ("IPAddress", ip), ("GoodsGroupsIDList", groups), ("Usability", usability),
		};

		[Fact]
		public void ManuallyItSendsTheWeighedGoodsOfTheChosenGroupsAndTheirNotes() {
			string scale = Warehouse.NewScale(out string ip);
			Warehouse.Start(Warehouse.ServerSection("1", Type, Settings("Manually", ip, ",2,3,").Append(("BoolOption1", "True")).ToArray()));

			// A ping goes before each of the three commands and once more after the last.
			Assert.Equal(new[] { "ping", "plu_clean", "ping", "plu_unicode", "ping", "exmsg", "ping" }, File.ReadLines(Path.Combine(scale, "commands.log")).Select(l => l.Split(' ')[0]));
			// Unlike the Aclas file, the group column holds the warehouse group ID, 2 or 3, and
			// isPCSSale is 1 only for 102, whose barcode has no '.'.
			Assert.Equal(new[] {
				"id\tplu\tcode\tdept\tgroup\tname1\tname2\tprice\tbarcode\tvaildDate\tlabel\tisPCSSale\ttareWeight\tallowChangePrice\tallowDiscount\t",
				// Department from the barcode; weighed (a '.' in it) with barcode type 7, else pieces with 12.
				"101\t101\t101\t28\t2\tПилешко филе\tохладено\t3.46\t7\t0\t3\t0\t0\t0\t0\t",
				"102\t102\t102\t29\t3\tСьомга\t\t20\t12\t0\t1\t1\t0\t0\t0\t",
			}, File.ReadAllLines(Path.Combine(scale, "plu_unicode.txt")));
			// There is one row per PLU with nine fields: 101 carries its Description and Catalog1,
			// while the one-character Catalog2 is dropped, and 102 has none.
			Assert.Equal(new[] { "101\tFresh chicken\tC1\t\t\t\t\t\t\t", "102\t\t\t\t\t\t\t\t\t" }, File.ReadAllLines(Path.Combine(scale, "exmsg.txt")));
			DeviceServer server = ServerHost.Servers.Single();
			Assert.Equal(MessageType.OK + ": Succesful export!", server.ServerMessage);
			Assert.False(server.Started);
		}

		[Fact]
		public void TheChosenGroupsAndUsabilityPickTheGoods() {
			// These are the same picks as in the Aclas test, under this server's usability names;
			// groups 4 and 9 yield only the header.
			foreach (var (groups, usability, codes) in new[] {
				(",3,", "AndNonUsedAndVeryUsed", new[] { "102" }),
				(",2,3,", "VeryUsedItems", new[] { "101" }),
				(",2,3,", "NotUsedItems", new[] { "102" }),
				(",4,9,", "AndNonUsedAndVeryUsed", new string[0]),
			}) {
				string scale = Warehouse.NewScale(out string ip);
				Warehouse.Start(Warehouse.ServerSection("1", Type, Settings("Manually", ip, groups, usability)));
				Assert.Equal(codes, File.ReadAllLines(Path.Combine(scale, "plu_unicode.txt")).Skip(1).Select(l => l.Split('\t')[0]));
				// The grid shows the list the export reads.
				Assert.NotNull(new ServerSettingsView(ServerHost.Servers.Single()).GetProperties()["GoodsGroupsIDList"]);
			}
		}

		[Fact]
		public void WithNoScaleAtTheAddressNothingIsSent() {
			// NewScale only makes folders under 127.0.1, so the stub has no scale at this address.
			Warehouse.Start(Warehouse.ServerSection("1", Type, Settings("Manually", "127.0.2.1", ",2,")));
			Assert.Equal("Error: No connection to scales!", ServerHost.Servers.Single().ServerMessage);
		}

		[Fact]
		public void DailyAndOnceItSendsAtTheTimesTheGridShows() {
			string daily = Warehouse.NewScale(out string dailyIp), once = Warehouse.NewScale(out string onceIp);
			// As in the Aclas test, the daily send is due at the time of day two seconds ahead,
			// and the ExpectDay send one second after that.
			DateTime at = DateTime.Now.AddSeconds(2);
			Warehouse.Start(
				Warehouse.ServerSection("1", Type, Settings("OnlyTime", dailyIp, ",2,").Append(("OnlyTimeToSendData", Warehouse.Setting(at.AddDays(-100))))
					.Append(("TimeToSendData", Warehouse.Setting(at.AddHours(1)))).ToArray()),
				Warehouse.ServerSection("2", Type, Settings("ExpectDay", onceIp, ",2,").Append(("TimeToSendData", Warehouse.Setting(at.AddSeconds(1)))).ToArray()));
			try {
				Assert.False(File.Exists(Path.Combine(daily, "plu_unicode.txt")));
				Assert.True(Warehouse.Arrives(Path.Combine(daily, "plu_unicode.txt")));
				Assert.True(Warehouse.Arrives(Path.Combine(once, "plu_unicode.txt")));
			} finally {
				// Stops both servers even if an assertion fails.
				ServerHost.Servers.ForEach(ServerHost.Stop);
			}
		}
	}
}
