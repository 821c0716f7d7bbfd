using System.Collections.Generic;
using SelnoLor.Models.WhProDB;

namespace SelnoLor.ViewModels
{
    /// <summary>The goods of the warehouse to pick one from.</summary>
    public class SelectGoodViewModel
    {
        public List<GoodRow> Goods { get; } = GoodRow.LoadGoodRows();
        public GoodRow SelectedGood { get; set; }
    }
}
