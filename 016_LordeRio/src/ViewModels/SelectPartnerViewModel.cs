/*
 * Reads every partner from the warehouse data service once, when built, keeping id, company and
 * Bulstat for a picker; SelectedPartner holds the pick and raises PropertyChanged. The list is
 * fixed after construction, so a partner added later appears only in a new instance.
 */
using System.Collections.Generic;
using System.Linq;
using LordeRio.Infrastructure.Models.Data;

namespace LordeRio.ViewModels
{
    /// <summary>The warehouse's partners, to pick the supplier of an imported item.</summary>
    public class SelectPartnerViewModel : BaseViewModel
    {
        private PartnerListItem selectedPartner;

        public SelectPartnerViewModel()
        {
            Partners = SD.WhDataService.GetAllPartners()
                .Select(p => new PartnerListItem { Id = p.ID, Company = p.Company, Bulstat = p.Bulstat })
                .ToList();
        }

        public List<PartnerListItem> Partners { get; }

        public PartnerListItem SelectedPartner
        {
            get { return selectedPartner; }
            set { SetProperty(ref selectedPartner, value); }
        }
    }

    public class PartnerListItem
    {
        public int Id { get; set; }
        public string Company { get; set; }
        public string Bulstat { get; set; }
    }
}
