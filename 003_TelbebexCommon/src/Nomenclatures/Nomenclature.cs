using System;
using System.Data;
using Telbebex.Data;
using static Telbebex.Common.CommonModule;

namespace Telbebex.Nomenclatures {
	public interface INomenclature {
		/// <summary>Whether a search found its record.</summary>
		public enum SearchResultsType { rtFind = 0, Success = 0, Found = 0, FullMatch = 0, OK = 0, srtNone = 1 }
	}

	/// <summary>
	/// A list of the warehouse's records (goods, partners …) read from one table, with a current
	/// record that Find selects and that Add and Edit write back.
	/// </summary>
	public abstract class Nomenclature : INomenclature {
		protected readonly Database db;
		private DataSet data;

		/// <summary>The table's records, read on first use.</summary>
		public DataSet NomenclatureDataSet {
			get {
				if (data == null) Load(false);
				return data;
			}
		}

		protected Nomenclature(Database db) {
			this.db = db;
		}

		protected abstract string TableName { get; }

		/// <summary>Reads the table, again when reload is set; deleted records only when includeDeleted.</summary>
		public void Load(bool reload = true, bool includeDeleted = false) {
			if (data == null || reload)
				data = db.ExecuteDataset(SelectSql + (includeDeleted || !HasDeleted ? "" : " WHERE Deleted = 0"), TableName);
		}

		/// <summary>Reads the table again.</summary>
		public void Load() {
			Load(true);
		}

		/// <summary>Reads the records that a query with '?' parameters selects.</summary>
		protected void Load(string sql, params object[] parameters) {
			data = db.ExecuteDataset(sql, parameters);
			data.Tables[0].TableName = TableName;
		}

		protected virtual string SelectSql => "SELECT * FROM " + TableName;
		protected virtual bool HasDeleted => false;
		protected virtual string NameColumn => "Name";

		/// <summary>Makes the record with this ID the current one.</summary>
		public INomenclature.SearchResultsType Find(long id) {
			Load(false, true);
			DataRow[] rows = NomenclatureDataSet.Tables[0].Select("ID = " + id);
			if (rows.Length == 0) return INomenclature.SearchResultsType.srtNone;
			SetCurrent(rows[0]);
			return INomenclature.SearchResultsType.rtFind;
		}

		/// <summary>Makes the record with this code or name (or, when partial, a name starting so) the current one.</summary>
		public INomenclature.SearchResultsType Find(string text, bool partial = false) {
			Load(false);
			foreach (DataRow row in NomenclatureDataSet.Tables[0].Rows)
				if (Text(row, "Code") == text || string.Equals(Text(row, NameColumn), text, StringComparison.CurrentCultureIgnoreCase)
					|| partial && Text(row, NameColumn).StartsWith(text, StringComparison.CurrentCultureIgnoreCase)) {
					SetCurrent(row);
					return INomenclature.SearchResultsType.rtFind;
				}
			return INomenclature.SearchResultsType.srtNone;
		}

		/// <summary>Makes the record with this name the current one.</summary>
		public INomenclature.SearchResultsType QuickFind(string name) {
			Load(false);
			foreach (DataRow row in NomenclatureDataSet.Tables[0].Rows)
				if (string.Equals(row[NameColumn] as string, name, StringComparison.CurrentCultureIgnoreCase)) {
					SetCurrent(row);
					return INomenclature.SearchResultsType.rtFind;
				}
			return INomenclature.SearchResultsType.srtNone;
		}

		protected abstract void SetCurrent(DataRow row);

		/// <summary>Inserts the current record, which then holds its new ID; the list is read again.</summary>
		protected int Insert(string columns, params object[] values) {
			db.ExecuteNonQuery("INSERT INTO " + TableName + " (" + columns + ") VALUES (" + string.Join(", ", Array.ConvertAll(values, v => "?")) + ")", values);
			int id = Convert.ToInt32(db.ExecuteScalar("SELECT MAX(ID) FROM " + TableName));
			Load(true);
			return id;
		}

		/// <summary>Writes the columns of the record with this ID; the list is read again.</summary>
		protected bool Update(int id, string[] columns, params object[] values) {
			object[] parameters = new object[values.Length + 1];
			values.CopyTo(parameters, 0);
			parameters[values.Length] = id;
			bool done = db.ExecuteNonQuery("UPDATE " + TableName + " SET " + string.Join(", ", Array.ConvertAll(columns, c => c + " = ?")) + " WHERE ID = ?", parameters) > 0;
			Load(true);
			return done;
		}

		protected static string Text(DataRow row, string column) => row[column] as string ?? "";
		protected static double Number(DataRow row, string column) => row[column] is DBNull ? 0 : Convert.ToDouble(row[column]);
		protected static int Whole(DataRow row, string column) => row[column] is DBNull ? 0 : Convert.ToInt32(row[column]);
	}

	/// <summary>The goods (table goods) with their VAT rate and stock; Good is the current one.</summary>
	public class Goods : Nomenclature {
		private static readonly string[] Columns = { "Code", "Name", "Name2", "Measure1", "Measure2", "Ratio", "BarCode1", "BarCode2", "BarCode3",
			"Catalog1", "Catalog2", "Catalog3", "Description", "PriceIn", "PriceOut1", "PriceOut2", "PriceOut3", "PriceOut4", "PriceOut5", "PriceOut6",
			"PriceOut7", "PriceOut8", "PriceOut9", "PriceOut10", "MinQtty", "NormalQtty", "TaxGroup", "GroupID", "Type", "IsRecipe", "IsVeryUsed", "Deleted" };

		public TGood Good { get; set; }

		/// <summary>The price group whose price Good.PriceOut is (WarehousePro.SetDisplayPriceOut).</summary>
		public int DisplayPriceGroup { get; set; }

		public Goods(Database db) : base(db) { }

		protected override string TableName => "goods";
		protected override bool HasDeleted => true;
		protected override string SelectSql =>
			"SELECT * FROM (SELECT g.*, v.VATValue, (SELECT SUM(s.Qtty) FROM store s WHERE s.GoodID = g.ID) AS Qtty FROM goods g LEFT JOIN vatgroups v ON v.ID = g.TaxGroup) goods";

		protected override void SetCurrent(DataRow row) {
			Good = new TGood {
				ID = Whole(row, "ID"), Code = Text(row, "Code"), Name = Text(row, "Name"), DisplayName = Text(row, "Name2"),
				Measure1 = Text(row, "Measure1"), Measure2 = Text(row, "Measure2"), Ratio = Number(row, "Ratio"),
				BarCode1 = Text(row, "BarCode1"), BarCode2 = Text(row, "BarCode2"), BarCode3 = Text(row, "BarCode3"),
				Catalog1 = Text(row, "Catalog1"), Catalog2 = Text(row, "Catalog2"), Catalog3 = Text(row, "Catalog3"), Description = Text(row, "Description"),
				PriceIn = Number(row, "PriceIn"), PriceOut1 = Number(row, "PriceOut1"), PriceOut2 = Number(row, "PriceOut2"), PriceOut3 = Number(row, "PriceOut3"),
				PriceOut4 = Number(row, "PriceOut4"), PriceOut5 = Number(row, "PriceOut5"), PriceOut6 = Number(row, "PriceOut6"), PriceOut7 = Number(row, "PriceOut7"),
				PriceOut8 = Number(row, "PriceOut8"), PriceOut9 = Number(row, "PriceOut9"), PriceOut10 = Number(row, "PriceOut10"),
				MinQtty = Number(row, "MinQtty"), NominalQtty = Number(row, "NormalQtty"), VATGroupID = Whole(row, "TaxGroup"), VATValue = Number(row, "VATValue") / 100,
				PriceOut = Number(row, "PriceOut" + (DisplayPriceGroup + 1)),
				GroupID = Whole(row, "GroupID"), Type = (GoodType)Whole(row, "Type"), IsRecipe = Whole(row, "IsRecipe") != 0, IsVeryUsed = Whole(row, "IsVeryUsed") != 0,
				Discontinued = Whole(row, "Deleted") != 0, Qtty = Number(row, "Qtty"),
			};
		}

		private object[] Values(TGood g) => new object[] { g.Code ?? "", g.Name ?? "", g.DisplayName ?? "", g.Measure1 ?? "", g.Measure2 ?? "", g.Ratio,
			g.BarCode1 ?? "", g.BarCode2 ?? "", g.BarCode3 ?? "", g.Catalog1 ?? "", g.Catalog2 ?? "", g.Catalog3 ?? "", g.Description ?? "", g.PriceIn,
			g.PriceOut1, g.PriceOut2, g.PriceOut3, g.PriceOut4, g.PriceOut5, g.PriceOut6, g.PriceOut7, g.PriceOut8, g.PriceOut9, g.PriceOut10,
			g.MinQtty, g.NominalQtty, g.VATGroupID, g.GroupID, (int)g.Type, g.IsRecipe ? 1 : 0, g.IsVeryUsed ? 1 : 0, g.Discontinued ? 1 : 0 };

		/// <summary>Adds Good as a new good; it stays the current one unless clear is set.</summary>
		public bool Add(bool clear = false) {
			int id = Insert(string.Join(", ", Columns), Values(Good));
			if (clear) Good = default(TGood); else Find(id);
			return id > 0;
		}

		/// <summary>Reads the goods of a group (0: all) with their stock in one location.</summary>
		public void Load(long objectID, long groupID = 0) {
			Load("SELECT * FROM (SELECT g.*, v.VATValue, (SELECT SUM(s.Qtty) FROM store s WHERE s.GoodID = g.ID AND s.ObjectID = ?) AS Qtty " +
				"FROM goods g LEFT JOIN vatgroups v ON v.ID = g.TaxGroup) goods WHERE Deleted = 0 AND (? = 0 OR GroupID = ?)", objectID, groupID, groupID);
		}

		/// <summary>Writes Good over the good with its ID.</summary>
		public bool Edit() => Update(Good.ID, Columns, Values(Good));

		/// <summary>The highest numeric goods code.</summary>
		public long GetMaxCode() {
			long max = 0;
			foreach (DataRow row in db.ExecuteDataset("SELECT Code FROM goods").Tables[0].Rows)
				if (long.TryParse(Text(row, "Code"), out long code) && code > max) max = code;
			return max;
		}
	}

	/// <summary>The partners (table partners); Partner is the current one.</summary>
	public class Partners : Nomenclature {
		private static readonly string[] Columns = { "Code", "Company", "Company2", "MOL", "MOL2", "City", "City2", "Address", "Address2", "Phone", "Phone2",
			"Fax", "eMail", "TaxNo", "Bulstat", "BankName", "BankCode", "BankAcct", "BankVATAcct", "CardNumber", "Note1", "Note2", "PriceGroup", "Discount",
			"Type", "GroupID", "IsVeryUsed", "Deleted" };

		public TPartner Partner { get; set; } = new TPartner();

		public Partners(Database db) : base(db) { }

		protected override string TableName => "partners";
		protected override bool HasDeleted => true;
		protected override string NameColumn => "Company";

		protected override void SetCurrent(DataRow row) {
			Partner = new TPartner {
				ID = Whole(row, "ID"), Code = Text(row, "Code"), Company = Text(row, "Company"), DisplayCompany = Text(row, "Company2"),
				MOL = Text(row, "MOL"), DisplayMOL = Text(row, "MOL2"), City = Text(row, "City"), DisplayCity = Text(row, "City2"),
				Address = Text(row, "Address"), DisplayAddress = Text(row, "Address2"), Phone = Text(row, "Phone"), DisplayPhone = Text(row, "Phone2"),
				Fax = Text(row, "Fax"), email = Text(row, "eMail"), TaxNo = Text(row, "TaxNo"), Bulstat = Text(row, "Bulstat"),
				BankName = Text(row, "BankName"), BankCode = Text(row, "BankCode"), BankAcct = Text(row, "BankAcct"), BankVATAcct = Text(row, "BankVATAcct"),
				CardNumber = Text(row, "CardNumber"), Note1 = Text(row, "Note1"), Note2 = Text(row, "Note2"), PriceGroup = (GoodPriceGroup)Whole(row, "PriceGroup"),
				Discount = Number(row, "Discount"), Type = (PartnerType)Whole(row, "Type"), GroupID = Whole(row, "GroupID"),
				IsVeryUsed = Whole(row, "IsVeryUsed") != 0, Disabled = Whole(row, "Deleted") != 0,
			};
		}

		private object[] Values(TPartner p) => new object[] { p.Code ?? "", p.Company ?? "", p.DisplayCompany ?? "", p.MOL ?? "", p.DisplayMOL ?? "",
			p.City ?? "", p.DisplayCity ?? "", p.Address ?? "", p.DisplayAddress ?? "", p.Phone ?? "", p.DisplayPhone ?? "", p.Fax ?? "", p.email ?? "",
			p.TaxNo ?? "", p.Bulstat ?? "", p.BankName ?? "", p.BankCode ?? "", p.BankAcct ?? "", p.BankVATAcct ?? "", p.CardNumber ?? "", p.Note1 ?? "",
			p.Note2 ?? "", (int)p.PriceGroup, p.Discount, (int)p.Type, p.GroupID, p.IsVeryUsed ? 1 : 0, p.Disabled ? 1 : 0 };

		/// <summary>Adds Partner as a new partner; it stays the current one unless clear is set.</summary>
		public bool Add(bool clear = false) {
			int id = Insert(string.Join(", ", Columns), Values(Partner));
			if (clear) Partner = new TPartner(); else Find(id);
			return id > 0;
		}

		/// <summary>Whether Partner can be saved: it has a name.</summary>
		public bool Validate() => !string.IsNullOrWhiteSpace(Partner.Company);

		/// <summary>Writes Partner over the partner with its ID.</summary>
		public bool Edit() => Update(Partner.ID, Columns, Values(Partner));
	}

	/// <summary>The locations (table objects); Object is the current one.</summary>
	public class Objects : Nomenclature {
		public TObject Object { get; private set; } = new TObject();

		public Objects(Database db) : base(db) { }

		protected override string TableName => "objects";

		protected override void SetCurrent(DataRow row) {
			Object = new TObject { ID = Whole(row, "ID"), Code = Text(row, "Code"), Name = Text(row, "Name"), GroupID = Whole(row, "GroupID"), PriceGroup = Whole(row, "PriceGroup") };
		}

		/// <summary>Makes the location with this name the current one; deleted ones only when includeDeleted.</summary>
		public INomenclature.SearchResultsType Find(string name, bool includeDeleted) {
			Load(false, includeDeleted);
			return QuickFind(name);
		}
	}

	/// <summary>The users (table users); User is the current one.</summary>
	public class Users : Nomenclature {
		public TUser User { get; private set; } = new TUser();

		public Users(Database db) : base(db) { }

		protected override string TableName => "users";

		protected override void SetCurrent(DataRow row) {
			User = new TUser { ID = Whole(row, "ID"), Code = Text(row, "Code"), Name = Text(row, "Name"), GroupID = Whole(row, "GroupID"), UserLevel = Whole(row, "UserLevel") };
		}

		/// <summary>Reads the user with this ID alone.</summary>
		public void Load(long userID) {
			Load(SelectSql + " WHERE ID = ?", userID);
		}
	}

	/// <summary>The groups of one nomenclature: table goodsgroups for GroupTable "Goods", partnersgroups for "Partners" ….</summary>
	public class Groups : Nomenclature {
		public string GroupTable { get; set; } = "Goods";

		public Groups(Database db) : base(db) { }

		protected override string TableName => GroupTable + "groups";

		protected override void SetCurrent(DataRow row) { }
	}

	/// <summary>The VAT groups (table vatgroups); VATGroup is the current one.</summary>
	public class VATGroups : Nomenclature {
		public TVATGroup VATGroup { get; private set; } = new TVATGroup();

		public VATGroups(Database db) : base(db) { }

		protected override string TableName => "vatgroups";

		protected override void SetCurrent(DataRow row) {
			VATGroup = new TVATGroup { ID = Whole(row, "ID"), Code = Text(row, "Code") };
		}
	}
}
