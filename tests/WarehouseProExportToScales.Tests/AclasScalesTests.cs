/*
 * Starts the Aclas export server from a generated settings section through Warehouse.Start, then
 * checks what the stub scale received. Each scale is a folder named by its IP address, and the
 * checks read its task log of file sends, the cp1251 PLU and note files, and the server's final
 * message. Goods come from the shared warehouse database, and the group list and usability
 * settings decide which of them are sent. On-demand runs finish inside Warehouse.Start, while the
 * timed start types run in the background and are awaited by polling for a file.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.PropertyGridExt;
using Xunit;

namespace WarehouseProExportToScales.Tests {
	/// <summary>022: the Aclas scales server, started by the Utility Center, sends to a scale of stubs/AclasSDK.</summary>
	public class AclasScalesTests {
		private const string Type = "WarehouseProExportToDatecsScales.WarehouseProExportToAclasScales";
		private static readonly Encoding Cp1251 = Encoding.GetEncoding(1251);

		/// <summary>
		/// Reads the file the stub wrote for one data type, named by its number, such as 0.txt for
		/// the PLU rows.
		/// </summary>
		private static string[] Read(string scale, int dataType) => File.ReadAllLines(Path.Combine(scale, dataType + ".txt"), Cp1251);

		[Fact]
		public void OnDemandItSendsTheWeighedGoodsOfTheChosenGroupsAndTheirNotes() {
			string scale = Warehouse.NewScale(out string ip);
			Warehouse.Start(Warehouse.ServerSection("1", Type, ("AutoStart", "True"), ("StartTypeSendData", "OnDemand"), ("IPAddress", ip),
				("GoodsGroupsIDList", ",2,3,"), ("Usability", "NotUsedAndVeryUsed"), ("BoolOption1", "True")));

			// The scale's PLUs are deleted first, then the PLUs and the four notes are sent.
			Assert.Equal(new[] { "3 0", "0 0", "0 12", "0 13", "0 14", "0 28" }, File.ReadLines(Path.Combine(scale, "tasks.log")).Select(l => l.Substring(0, l.LastIndexOf(' '))));
			// The files it sent are not left in the temp folder.
			Assert.All(File.ReadLines(Path.Combine(scale, "tasks.log")).Skip(1), l => Assert.False(File.Exists(l.Substring(l.LastIndexOf(' ') + 1))));
			string[] plus = Read(scale, 0);
			Assert.Equal("ID\tItemCode\tDepartmentID\tGroupID\tName1\tName2\tName3\tPrice\tUnitID\tBarcodeType1\tLabel1ID\tProducedDate\tFreshnessDate\tValidDate\tFlag1\tFlag2\tFlag3\t", plus[0]);
			// Good 101 shows the three-way split of Name2 on '|', the price 3.456 rounded to 3.46,
			// and department 28 taken from the front of its barcode.
			Assert.Matches(@"^101\t101\t28\t1\tПилешко филе\tохладено\tBG\t3\.46\t4\t7\t3\t\d{4}/\d\d/\d\d \d\d:\d\d:\d\d\t0\t0\t60\t240\t0\t$", plus[1]);
			Assert.Matches(@"^102\t102\t28\t1\tСьомга\t\t\t20\t4\t7\t1\t", plus[2]);
			// A header plus two rows: 103 has a barcode with no '.', 104 sits in group 4 outside
			// the list, and 105 is deleted, so none of them is sent.
			Assert.Equal(3, plus.Length);
			// A note of one character or none leaves its item's line empty.
			Assert.Equal(new[] { "PLUID\tValue\t", "101\tFresh chicken\t", "" }, Read(scale, 12));
			Assert.Equal(new[] { "PLUID\tValue\t", "101\tC1\t", "" }, Read(scale, 13));
			// Catalog2 of 101 is the single character x, so this note file has no row for either
			// good.
			Assert.Equal(new[] { "PLUID\tValue\t", "", "" }, Read(scale, 14));
			DeviceServer server = ServerHost.Servers.Single();
			Assert.Equal("Succesful export!", server.ServerMessage);
			Assert.False(server.Started);
		}

		[Fact]
		public void TheChosenGroupsAndUsabilityPickTheGoods() {
			// Each case starts a fresh server and scale: group 3 alone gives 102, VeryUsed keeps
			// 101 (the one good with IsVeryUsed set), and a list naming no warehouse group sends
			// only the header.
			foreach (var (groups, usability, codes) in new[] {
				(",3,", "NotUsedAndVeryUsed", new[] { "102" }),
				(",2,3,", "VeryUsed", new[] { "101" }),
				(",2,3,", "NotUsed", new[] { "102" }),
				("x,4,9", "NotUsedAndVeryUsed", new string[0]),
			}) {
				string scale = Warehouse.NewScale(out string ip);
				Warehouse.Start(Warehouse.ServerSection("1", Type, ("AutoStart", "True"), ("StartTypeSendData", "OnDemand"), ("IPAddress", ip),
					("GoodsGroupsIDList", groups), ("Usability", usability)));
				Assert.Equal(codes, Read(scale, 0).Skip(1).Select(l => l.Split('\t')[1]));
				// The grid shows the list the export reads.
				Assert.NotNull(new ServerSettingsView(ServerHost.Servers.Single()).GetProperties()["GoodsGroupsIDList"]);
			}
		}

		[Fact]
		public void DailyAndOnceItSendsAtTheTimesTheGridShows() {
			string daily = Warehouse.NewScale(out string dailyIp), once = Warehouse.NewScale(out string onceIp);
			// Two seconds ahead, so neither time has come when Start returns; the daily server
			// uses only the time of day of OnlyTimeToSendData, which is 100 days back, and the
			// once server fires a second later, both inside the 6 s that Arrives waits.
			DateTime at = DateTime.Now.AddSeconds(2);
			Warehouse.Start(
				Warehouse.ServerSection("1", Type, ("AutoStart", "True"), ("StartTypeSendData", "OnlyOnTime"), ("IPAddress", dailyIp), ("GoodsGroupsIDList", ",2,"),
					("OnlyTimeToSendData", Warehouse.Setting(at.AddDays(-100))), ("TimeToSendData", Warehouse.Setting(at.AddHours(1)))),
				Warehouse.ServerSection("2", Type, ("AutoStart", "True"), ("StartTypeSendData", "OnlyOnceAtTime"), ("IPAddress", onceIp), ("GoodsGroupsIDList", ",2,"),
					("TimeToSendData", Warehouse.Setting(at.AddSeconds(1)))));
			try {
				Assert.False(File.Exists(Path.Combine(daily, "0.txt")));
				Assert.True(Warehouse.Arrives(Path.Combine(daily, "0.txt")));
				Assert.True(Warehouse.Arrives(Path.Combine(once, "0.txt")));
			} finally {
				// Stops both timed servers even when an assertion fails, so no send of theirs
				// lands in a later test.
				ServerHost.Servers.ForEach(ServerHost.Stop);
			}
		}
	}
}
