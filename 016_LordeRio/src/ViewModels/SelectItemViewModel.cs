/*
 * Reads every good from the warehouse data service once, when built, as id and name pairs for a
 * picker; SelectedItem holds the pick and raises PropertyChanged. The list is never reloaded, so
 * goods added later need a new instance.
 */
using System.Collections.Generic;
using System.Linq;
using LordeRio.Infrastructure.Models.Data;

namespace LordeRio.ViewModels
{
    /// <summary>The warehouse's goods, to pick the good an imported item is taken in as.</summary>
    public class SelectItemViewModel : BaseViewModel
    {
        private GoodListItem selectedItem;

        public SelectItemViewModel()
        {
            Items = SD.WhDataService.GetAllGoods()
                .Select(g => new GoodListItem { Id = g.ID, Name = g.Name })
                .ToList();
        }

        public List<GoodListItem> Items { get; }

        public GoodListItem SelectedItem
        {
            get { return selectedItem; }
            set { SetProperty(ref selectedItem, value); }
        }
    }

    public class GoodListItem
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }
}
