namespace WooCommerceDataExchange.Models
{
    /// <summary>Which way the catalogue goes: from the warehouse to the shop, or from the shop to the warehouse (0: not chosen yet).</summary>
    public enum EExchangeWay { Mi2Site = 1, Site2Mi = 2 }

    /// <summary>The server's two jobs: the catalogue exchange (send timer) and the orders import (get timer).</summary>
    public enum ETaskType { Export, Import }

    /// <summary>A goods group made at the top of the tree, or under another group.</summary>
    public enum EGroupType { Normal, SubGroup }

    /// <summary>How the import of one order ended.</summary>
    public enum EImportResult { Success, LocationNotFound, PartnerNotFound, UserNotFound, ItemNotFound, OperationNotSaved, Unknown }

    /// <summary>A goods group of the warehouse (ID, tree Code, Name) and the shop's category it stands for.</summary>
    public struct SGroup
    {
        public int ID;
        public string Code;
        public string Name;
        public int WCGroupID;
        public int WCParentID;
    }

    /// <summary>A line of an order as the warehouse books it: the good, its price, quantity and percent discount.</summary>
    public class MiOperationItemModel
    {
        public string sku;
        public string name;
        public double price;
        public double quantity;
        public double PercentDiscount;
        public int GoodID;
    }
}
