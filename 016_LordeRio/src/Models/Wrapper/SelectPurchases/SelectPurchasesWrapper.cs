/*
 * Wraps a purchase selection whose item list is exposed as a change-tracking collection of
 * per-item wrappers. Collection setup requires the model's ItemList to be present, wraps each
 * entry, and registers the wrapped collection against the model list.
 */
using System;
using System.Linq;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SelectPurchases;

namespace LordeRio.Models.Wrapper.SelectPurchases
{
    public class SelectPurchasesWrapper : ModelWrapper<Models.WrapModel.SelectPurchases.SelectPurchases>
    {
        public SelectPurchasesWrapper(Models.WrapModel.SelectPurchases.SelectPurchases model)
            : base(model)
        {
        }
        protected override void InitializeCollectionProperties(Models.WrapModel.SelectPurchases.SelectPurchases model)
        {

            // A null list fails fast with an ArgumentException whose parameter name is "ItemList".
            // An empty list is accepted and gives an empty collection.
            if (model.ItemList == null)
            {
                throw new ArgumentException("ItemList cant be null", nameof(model.ItemList));
            }
            ItemList = new ChangeTrackingCollection<SelectPurchasesItemsInformationWrapper>(
                          model.ItemList.Select(e => new SelectPurchasesItemsInformationWrapper(e)));
            // ItemList must be assigned before this call because it is the collection passed in
            // here.
            RegisterCollection(ItemList, model.ItemList);

        }

        public ChangeTrackingCollection<SelectPurchasesItemsInformationWrapper> ItemList { get; private set; }
    }

    public class SelectPurchasesItemsInformationWrapper : ModelWrapper<SelectPurchasesItemInformation>
    {
        public SelectPurchasesItemsInformationWrapper(SelectPurchasesItemInformation model)
            : base(model)
        {
        }
    }
}
