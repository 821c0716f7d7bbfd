using System.Data;
using Telbebex.Data;
using static Telbebex.Common.CommonModule;

namespace Telbebex.Nomenclatures {
	/// <summary>
	/// A list of the warehouse's records (goods, partners …) read from one table, with a current
	/// record that Find selects.
	/// </summary>
	public abstract class Nomenclature {
		protected readonly Database db;
		public DataSet NomenclatureDataSet { get; private set; }

		protected Nomenclature(Database db) {
			this.db = db;
		}

		protected abstract string TableName { get; }

		/// <summary>Reads the table, again when reload is set.</summary>
		public void Load(bool reload) {
			if (NomenclatureDataSet == null || reload)
				NomenclatureDataSet = db.ExecuteDataset("SELECT * FROM " + TableName, TableName);
		}

		/// <summary>Makes the record with this ID the current one; false when there is none.</summary>
		public bool Find(long id) {
			Load(false);
			DataRow[] rows = NomenclatureDataSet.Tables[0].Select("ID = " + id);
			if (rows.Length == 0) return false;
			SetCurrent(rows[0]);
			return true;
		}

		protected abstract void SetCurrent(DataRow row);

		protected static string Text(DataRow row, string column) => row[column] as string ?? "";
	}

	/// <summary>The partners (table partners); Partner is the current one.</summary>
	public class Partners : Nomenclature {
		public TPartner Partner { get; private set; } = new TPartner();

		public Partners(Database db) : base(db) { }

		protected override string TableName => "partners";

		protected override void SetCurrent(DataRow row) {
			Partner = new TPartner {
				ID = System.Convert.ToInt32(row["ID"]), Code = Text(row, "Code"),
				Company = Text(row, "Company"), DisplayCompany = Text(row, "Company2"),
				MOL = Text(row, "MOL"), DisplayMOL = Text(row, "MOL2"),
				TaxNo = Text(row, "TaxNo"), Bulstat = Text(row, "Bulstat"),
			};
		}
	}
}
