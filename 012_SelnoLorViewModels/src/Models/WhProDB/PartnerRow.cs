using System;
using System.Data;
using System.Linq;
using TelbebexUtilityCenter;

namespace SelnoLor.Models.WhProDB
{
    /// <summary>A partner of the warehouse (a row of partners).</summary>
    public class PartnerRow
    {
        public int Id { get; set; }
        public string Company { get; set; }

        public override string ToString() => Company;

        /// <summary>The partner of this name, or null.</summary>
        public static PartnerRow LoadPartnerRowByName(string company) =>
            GlobalData.WHPro.dbApp.ExecuteDataset("SELECT ID, Company FROM partners WHERE Company = ? AND Deleted = 0", new object[] { company }).Tables[0].AsEnumerable()
                .Select(r => new PartnerRow { Id = Convert.ToInt32(r["ID"]), Company = r["Company"] as string }).FirstOrDefault();
    }
}
