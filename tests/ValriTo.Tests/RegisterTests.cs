using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using TelbebexUtilityCenter;
using Xunit;

namespace ValriTo.Tests {
	/// <summary>The offline cash register servers (019) on the register stand-ins, one register (port) per test.</summary>
	public class RegisterTests {
		private const string Mini = "ValriTo.DrarovoECRMiniOffline", T400 = "ValriTo.DrarovoECRMiniT400Offline";

		private static (string, (string, string)[]) Server(string type, (string shop, string client, int objectID, int group) shop, string send, string get, params (string, string)[] more) =>
			(type, new[] { ("PortNumber", shop.objectID.ToString()), ("BaudRate", "9600"), ("IDString", "MINI;1.0"), ("ServerObject", shop.shop), ("ServerPartner", shop.client),
				("GoodsGroupsIDList", $",{shop.group},"), ("StartTypeSendData", send), ("StartTypeGetData", get) }.Concat(more).ToArray());

		/// <summary>Runs the server once, loading the register (send) or reading it (get), until it stops itself.</summary>
		private static void Run(string type, (string shop, string client, int objectID, int group) shop, bool send) {
			string first = type == Mini ? "OnApplicationStart" : "ImmediateyAfterStarting", never = type == Mini ? "DontStart" : "Manually";
			DeviceServer server = Warehouse.Start(Server(type, shop, send ? first : never, send ? never : first)).Single();
			Assert.True(Warehouse.Await(() => !server.Started));
		}

		/// <summary>The file of the register on a port, where it keeps its PLUs and what they sold.</summary>
		private static string Register(string type, int port) => Path.Combine(Warehouse.Registers, (type == Mini ? "mini-" : "t400-") + port + ".txt");

		private static string[] Operations(int objectID) {
			using (var db = Warehouse.Open())
				return db.ExecuteDataset("SELECT OperType, Qtty, PriceOut, Note FROM operations WHERE ObjectID = ? ORDER BY OperType", objectID).Tables[0].Rows
					.Cast<DataRow>().Select(r => string.Join(" ", r.ItemArray).Trim()).ToArray();
		}

		/// <summary>Goods of the register's group and goods it must not get (a code that is no number, a group whose ID is in the register's).</summary>
		private static (string shop, string client, int objectID, int group) ShopWithGoods() {
			var shop = Warehouse.NewShop(1);
			Warehouse.AddGood("8", "Golden Delicious Apples", 9, 2.25, "2100008ww.wwwc", shop.group);
			Warehouse.AddGood("9", "Pears", 9, 2.25, "3800009", shop.group);
			Warehouse.AddGood("A10", "Plums", 9, 2.25, "", shop.group);
			Warehouse.AddGood("11", "Figs", 9, 2.25, "", shop.group % 1000);
			return shop;
		}

		[Fact]
		public void TheMiniIsProgrammedAndItsSalesAndRefundsComeBackAsDocuments() {
			var shop = Warehouse.NewShop(1);
			Warehouse.AddGood("7", "Apples", 9, 2.5, "", shop.group);
			Run(Mini, shop, true);
			Assert.Equal(new[] { "7;;2.5;0;1;1;0;0;0;0;0;Apples" }, File.ReadAllLines(Register(Mini, shop.objectID)));
			// A load for a shop that isn't found leaves the register as it is.
			Run(Mini, ("No such shop", shop.client, shop.objectID, shop.group), true);
			Assert.Equal(new[] { "7;;2.5;0;1;1;0;0;0;0;0;Apples" }, File.ReadAllLines(Register(Mini, shop.objectID)));

			// 3 sold for 7.50, 1 refunded for 2.50.
			File.WriteAllText(Register(Mini, shop.objectID), "7;;2.5;0;1;1;0;3;7.5;1;2.5;Apples");
			Run(Mini, shop, false);
			string register = "DM" + shop.objectID.ToString("D6");
			Assert.Equal(new[] { "2 3 2.5 " + register, "34 1 2.5 " + register }, Operations(shop.objectID));
		}

		[Fact]
		public void TheMiniGetsItsGroupsNumberedGoodsWithoutTheirWeightTemplateAndNamesCut() {
			var shop = ShopWithGoods();
			Run(Mini, shop, true);
			Assert.Equal(new[] { "8;2100008;2.25;0;1;1;0;0;0;0;0;Golden Delicious App", "9;3800009;2.25;0;1;1;0;0;0;0;0;Pears" },
				File.ReadAllLines(Register(Mini, shop.objectID)));
		}

		[Fact]
		public void TheT400IsProgrammedAndWhatItSoldComesBackAsASale() {
			var shop = Warehouse.NewShop(1);
			Warehouse.AddGood("7", "Apples", 9, 2.5, "", shop.group);
			Run(T400, shop, true);
			Assert.Equal(new[] { "7;1;0;0;0;0;1;2.5;;Apples;1000000" }, File.ReadAllLines(Register(T400, shop.objectID)));
			Run(T400, ("No such shop", shop.client, shop.objectID, shop.group), true);
			Assert.Equal(new[] { "7;1;0;0;0;0;1;2.5;;Apples;1000000" }, File.ReadAllLines(Register(T400, shop.objectID)));

			// 12 sold: the PLU's count goes down by 12.
			File.WriteAllText(Register(T400, shop.objectID), "7;1;0;0;0;0;1;2.5;;Apples;999988");
			Run(T400, shop, false);
			Assert.Equal(new[] { "2 12 2.5" }, Operations(shop.objectID));
			// The count is set back, so a second read before the next load books nothing again.
			Assert.Equal(new[] { "7;1;0;0;0;0;1;2.5;;Apples;1000000" }, File.ReadAllLines(Register(T400, shop.objectID)));
			Run(T400, shop, false);
			Assert.Equal(new[] { "2 12 2.5" }, Operations(shop.objectID));

			// Read every 0.2 s with loading off: a good added after the first reads is read too, once.
			var other = Warehouse.NewShop(1);
			File.WriteAllText(Register(T400, other.objectID), "7;1;0;0;0;0;1;2.5;;Apples;999995");
			DeviceServer server = Warehouse.Start(Server(T400, other, "Manually", "IntervalInMinutes", ("GetDataInterval", "1"))).Single();
			((System.Windows.Forms.Timer)server.GetType().GetField("GetDataTimer", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(server)).Interval = 200;
			for (int i = 0; i < 10; i++) {
				System.Windows.Forms.Application.DoEvents();
				System.Threading.Thread.Sleep(100);
			}
			Warehouse.AddGood("7", "Apples", 9, 2.5, "", other.group);
			Assert.True(Warehouse.Await(() => Operations(other.objectID).Length > 0));
			Assert.Equal(new[] { "2 5 2.5" }, Operations(other.objectID));
		}

		[Fact]
		public void TheT400GetsItsGroupsNumberedGoodsWeighedByTheirBarcodeInAnyCulture() {
			var shop = ShopWithGoods();
			CultureInfo culture = CultureInfo.CurrentCulture;
			CultureInfo.CurrentCulture = new CultureInfo("bg-BG");
			try {
				Run(T400, shop, true);
			} finally {
				CultureInfo.CurrentCulture = culture;
			}
			Assert.Equal(new[] { "8;1;1;0;0;0;1;2.25;2100008;Golden Delicious App;1000000", "9;1;0;0;0;0;1;2.25;3800009;Pears;1000000" },
				File.ReadAllLines(Register(T400, shop.objectID)));
		}

		[Fact]
		public void BothRegistersAreProgrammedAtTheMinuteSetOnce() {
			var mini = Warehouse.NewShop(0);
			var t400 = Warehouse.NewShop(0);
			Warehouse.AddGood("7", "Apples", 2.5, 9, "", mini.group);
			Warehouse.AddGood("7", "Apples", 2.5, 9, "", t400.group);
			var at = ("TimeToSendData", DateTime.Now.AddMinutes(1).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture));
			DeviceServer[] servers = Warehouse.Start(Server(Mini, mini, "TimeStamp", "DontStart", at), Server(T400, t400, "TimeOnce", "Manually", at));
			// The servers look at the clock every minute; here every 0.2 s.
			foreach (DeviceServer server in servers)
				((System.Windows.Forms.Timer)server.GetType().GetField("SendDataTimer", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(server)).Interval = 200;
			Assert.True(Warehouse.Await(() => servers.All(s => !s.Started)));
			Assert.StartsWith("7;", File.ReadAllText(Register(Mini, mini.objectID)));
			Assert.StartsWith("7;", File.ReadAllText(Register(T400, t400.objectID)));
		}
	}
}
