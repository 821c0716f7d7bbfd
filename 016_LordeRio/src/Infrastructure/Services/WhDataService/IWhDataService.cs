/*
 * Data contract over goods, partners and users, with TGood, TPartner and TUser brought in by the
 * static import of CommonModule. Besides lookups by id, it links a good to a supplier TIN and item
 * code. It also checks incoming purchases and imported items by supplier invoice or task code.
 */
using static Telbebex.Common.CommonModule;

namespace LordeRio.Infrastructure.Services.WhDataService
{
    public interface IWhDataService
    {
        TGood[] GetAllGoods();
        TGood GetGoodsById(int id);
        void UpdateGoodsCatalog1(int id, string resultCatalog1);
        TPartner[] GetAllPartners();
        TPartner GetPartnerById(int id);
        TUser[] GetAllUsers();
        TUser GetUserById(int id);
        bool SetAliasForGoodID(int goodId, string supplierTin, string itemCode);
        /// <summary>
        /// The nullable returns of this lookup and of GetPartnerByBulstat let them report that
        /// nothing matched the given TIN.
        /// </summary>
        TGood? GetGoodByAlias(string supplierTin, string itemCode);
        long? GetAcctByIncomingPurchase(string supplierTin, string spplrInvcNo);
        bool IsIncomingPurchaseApproved(string supplierTin, string spplrInvcNo);
        TPartner? GetPartnerByBulstat(string supplierTin);
        bool IsIncomingImmportedItemApproved(string taskCode);
    }
}
