/*
 * Tests the scales server end to end. Each test adds goods to the database from Warehouse, then
 * starts a server through Warehouse.Start with its settings. It waits with Warehouse.Await, which
 * pumps the message loop and stops the servers at the end. Finally it checks what the scale driver
 * wrote: a record file in the shared tool folder, and a CSV named after the server's ServerName. A
 * new Guid-based server name per test keeps each test's CSV apart in that shared folder.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.PropertyGridExt;
using Xunit;

namespace ScalesModule.Tests {
	/// <summary>The scales server (017) on the scale drivers of the DeviceManager stand-in.</summary>
	public class ScalesModuleTests {
		private const string Type = "ScalesModule.ScalesModule";
		/// <summary>
		/// The driver writes the record file and one CSV per server name into this folder under the
		/// common application data folder.
		/// </summary>
		private static readonly string ToolFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Telbebex", "Device Test Tool");

		/// <summary>
		/// Each good gets PriceOut1 9, PriceOut2 2.35 and the description "Fresh". The tests'
		/// expected prices are these values times 100: 900, or 235 when MIPrice chooses PriceOut2.
		/// The expected barcodes keep only the digits before the w's, so "2100101wwwwwc" becomes
		/// 2100101.
		/// </summary>
		private static void AddGood(string code, string name, string barcode, int group) {
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, PriceOut1, PriceOut2, BarCode1, Description, GroupID) VALUES (?, ?, ?, 9, 2.35, ?, 'Fresh', ?)", code, name, name, barcode, group);
		}

		[Fact]
		public void TheScaleGetsTheChosenWeighedGoodsAndTheirCsvIsWritten() {
			AddGood("101", "Apples", "2100101wwwwwc", 10);
			// Bread is in a chosen group but its barcode has no w/c pattern, and the expected
			// output leaves it out.
			AddGood("102", "Bread", "3800102", 10);
			// Cheese is in group 11, which is not among the chosen groups, so the expected output
			// leaves it out.
			AddGood("103", "Cheese", "2100103wwwwwc", 11);
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, PriceOut2, BarCode1, Description, GroupID) VALUES ('104', 'Plums', 'Plums', 1.2, '2100104wwwwwc', NULL, 10)");
			string name = "scales-" + Guid.NewGuid().ToString("N"), record = Path.Combine(ToolFolder, "Device Manager Scales.txt");
			// Deleting the record first means the file holds only this test's lines.
			File.Delete(record);

			DeviceServer server = Warehouse.Start(Type, ("ServerName", name), ("DriverID", "4"), ("StartTypeSendData", "Immediately"), ("StartTypeGetData", "Manual"),
				("GoodsGroupsIDList", "10"), ("MIPrice", "PriceOut2"));
			// In the Immediately mode the server stops itself once it has sent, which is what this
			// waits for.
			Assert.True(Warehouse.Await(() => !server.Started));
			// The scale drivers of the library, by name, and the chosen one's interface.
			Assert.Equal(new[] { "4 ScaleStandIn RS-232", "3 ScaleStandIn TCP/IP" }, server.DriversList.Select(d => d.Key + " " + d.Value));
			Assert.Equal(Interfaces.ComPort, GlobalData.Config.GetSection("1").Interface);
			// The record is expected to end with a Send line after the goods' lines.
			Assert.Equal(new[] { "ScaleItemPrograming|101|Apples|0|235|2100101|Fresh", "ScaleItemPrograming|104|Plums|0|120|2100104|", "ScaleItemPrograming|Send|Send|0|0|Send|Send" },
				File.ReadAllLines(record));
			// The CSV has one line per good, as code;name;0;price;barcode;description; ending in
			// CRLF, and has no Send line.
			Assert.Equal("101;Apples;0;235;2100101;Fresh;\r\n104;Plums;0;120;2100104;;\r\n", File.ReadAllText(Path.Combine(ToolFolder, name + ".csv")));
		}

		[Fact]
		public void TheGoodsOfTheDocumentsChosenInTheDocumentWindowAreSent() {
			AddGood("301", "Melons", "2100301wwwwwc", 13);
			AddGood("302", "Grapes", "2100302wwwwwc", 13);
			using (var db = Warehouse.Open())
				db.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, Qtty) SELECT 1, 9001, ID, 1, 1, 5 FROM goods WHERE Code = '301'");
			string name = "scales-" + Guid.NewGuid().ToString("N");

			// The window names each document as type-number and closes each with ';'.
			DeviceServer server = Warehouse.Start(Type, ("ServerName", name), ("DriverID", "4"), ("StartTypeSendData", "Immediately"), ("StartTypeGetData", "Manual"),
				("GoodsGroupsIDList", "13"), ("SelectedDocuments", "1-9001;"));
			Assert.True(Warehouse.Await(() => !server.Started));
			// Without MIPrice the price comes from PriceOut1: 9 × 100 = 900.
			Assert.Equal("301;Melons;0;900;2100301;Fresh;\r\n", File.ReadAllText(Path.Combine(ToolFolder, name + ".csv")));
		}

		[Fact]
		public void AServerStoppedWhileItSendsSendsAgainWhenStartedAgain() {
			AddGood("401", "Kiwis", "2100401wwwwwc", 14);
			string name = "scales-" + Guid.NewGuid().ToString("N"), csv = Path.Combine(ToolFolder, name + ".csv");
			DeviceServer server = Warehouse.Start(Type, ("ServerName", name), ("DriverID", "4"), ("StartTypeSendData", "Timer"), ("StartTypeGetData", "Manual"),
				("SendDataInterval", "1"), ("GoodsGroupsIDList", "14"));
			// Both fields are private to the module, so they are read by reflection; if the module
			// renames either field, GetField returns null and the test throws.
			FieldInfo timer = typeof(global::ScalesModule.ScalesModule).GetField("SendDataTimer", BindingFlags.NonPublic | BindingFlags.Instance);
			FieldInfo busy = typeof(global::ScalesModule.ScalesModule).GetField("deviceBusy", BindingFlags.NonPublic | BindingFlags.Instance);
			((System.Windows.Forms.Timer)timer.GetValue(server)).Interval = 200;
			// The user stops the server while a send lets the program's messages through.
			var user = new System.Windows.Forms.Timer { Interval = 1 };
			user.Tick += (sender, e) => {
				if ((bool)busy.GetValue(server)) {
					user.Stop();
					ServerHost.Stop(server);
				}
			};
			user.Start();
			Assert.True(Warehouse.Await(() => !server.Started));
			// The interrupted send may have written a CSV, so it is deleted; the later check then
			// proves a new send after the restart.
			File.Delete(csv);

			ServerHost.Start(server);
			((System.Windows.Forms.Timer)timer.GetValue(server)).Interval = 200;
			Assert.True(Warehouse.Await(() => File.Exists(csv)));
		}

		[Fact]
		public void TheGridOffersTheGoodsGroupsItReadsAndTheScaleDriversByName() {
			Warehouse.Start(Type, ("StartTypeSendData", "Manual"), ("StartTypeGetData", "Manual"));
			DeviceServer server = ServerHost.Servers.Single();
			PropertyDescriptorCollection shown = new ServerSettingsView(server).GetProperties();
			// The settings view does not show the GoodsGroupList property.
			Assert.Null(shown["GoodsGroupList"]);
			shown["GoodsGroupsIDList"].SetValue(server, "10");
			TypeConverter drivers = shown["DriverID"].Converter;
			// The converter shows the driver ids by their names, and converting a name back gives
			// the id.
			Assert.Equal(new[] { "ScaleStandIn RS-232", "ScaleStandIn TCP/IP" }, drivers.GetStandardValues().Cast<int>().Select(id => drivers.ConvertToString(id)));
			shown["DriverID"].SetValue(server, drivers.ConvertFromString("ScaleStandIn TCP/IP"));
			ServerHost.Save(server);
			var saved = new UtilityCenterConfig(GlobalData.Config.FileName).GetSection("1").Values;
			// The values are read back from a new config on the same file, so they prove what Save
			// wrote. 3 is the id the driver list gives ScaleStandIn TCP/IP.
			Assert.Equal(("10", "3"), (saved["GoodsGroupsIDList"], saved["DriverID"]));
		}

		[Theory]
		[InlineData("Timer")]
		[InlineData("OnlyDaily")]
		[InlineData("OnlyOnce")]
		public void EachStartTypeSendsAtItsTime(string startType) {
			AddGood("201", "Pears", "2100201wwwwwc", 12);
			// Past second 57 the test waits 3 s. Otherwise the minute could turn between computing
			// the send time and the server's check; for example, a start at 12:00:58 waits until
			// 12:01:01.
			if (DateTime.Now.Second > 57) Thread.Sleep(3000);
			// The once mode waits for the next minute, then sends and stops the server.
			DateTime at = startType == "OnlyOnce" ? DateTime.Now.AddMinutes(1) : DateTime.Now;
			string name = "scales-" + Guid.NewGuid().ToString("N"), csv = Path.Combine(ToolFolder, name + ".csv");

			DeviceServer server = Warehouse.Start(Type, ("ServerName", name), ("DriverID", "4"), ("StartTypeSendData", startType), ("StartTypeGetData", "Manual"),
				("SendDataInterval", "1"), ("TimeToSendData", at.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)), ("GoodsGroupsIDList", "12"));
			// The server looks at the clock every minute; here every 0.2 s.
			((System.Windows.Forms.Timer)typeof(global::ScalesModule.ScalesModule).GetField("SendDataTimer", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(server)).Interval = 200;
			// In the once mode it is not enough for the file to exist; the server must also have
			// stopped itself.
			Assert.True(Warehouse.Await(() => File.Exists(csv) && (startType != "OnlyOnce" || !server.Started)));
		}
	}
}
