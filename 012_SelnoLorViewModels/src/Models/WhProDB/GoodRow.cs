/*
 * Reads goods from the warehouse database into GoodRow objects. Each lookup is one parameterized
 * query on the shared warehouse connection, and Load turns every returned row into a GoodRow.
 * Code, Name and the Measure1 column are read as text, so a DBNull in any of them becomes null.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TelbebexUtilityCenter;

namespace SelnoLor.Models.WhProDB
{
    /// <summary>A good of the warehouse (a row of goods).</summary>
    public class GoodRow
    {
        public int Id { get; set; }
        public string Code { get; set; }
        public string Name { get; set; }
        public string Measure { get; set; }

        public override string ToString() => Name;

        /// <summary>The good whose alias (goodsaliases) the name is, or null.</summary>
        public static GoodRow LoadGoodRowByAlias(string alias) => Load("SELECT g.* FROM goods g JOIN goodsaliases a ON a.GoodID = g.ID WHERE a.Alias = ? AND g.Deleted = 0", alias).FirstOrDefault();

        /// <summary>
        /// Matches by ID alone, so deleted goods are found too; null when no row has this ID.
        /// </summary>
        public static GoodRow GetGoodRow(int id) => Load("SELECT * FROM goods WHERE ID = ?", id).FirstOrDefault();

        public static GoodRow LoadGoodRowByName(string name) => Load("SELECT * FROM goods WHERE Name = ? AND Deleted = 0", name).FirstOrDefault();

        public static List<GoodRow> LoadGoodRows() => Load("SELECT * FROM goods WHERE Deleted = 0 ORDER BY Name");

        /// <summary>
        /// ID is read with Convert.ToInt32, which throws on DBNull. The text columns use as string,
        /// so they never throw.
        /// </summary>
        private static List<GoodRow> Load(string sql, params object[] parameters) =>
            GlobalData.WHPro.dbApp.ExecuteDataset(sql, parameters).Tables[0].AsEnumerable()
                .Select(r => new GoodRow { Id = Convert.ToInt32(r["ID"]), Code = r["Code"] as string, Name = r["Name"] as string, Measure = r["Measure1"] as string }).ToList();
    }
}
