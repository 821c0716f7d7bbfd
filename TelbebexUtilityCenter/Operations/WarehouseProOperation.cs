using System;
using System.Data;
using System.Linq;
using Telbebex.Operations;
using static Telbebex.Common.CommonModule;

namespace TelbebexUtilityCenter.Operations
{
    /// <summary>The setting of an operation that is missing or wrong.</summary>
    public struct InvalidValue
    {
        public string ColumnName;
        public string Message;
    }

    /// <summary>
    /// An operation of the warehouse as the servers fill it: goods added by ID or code at their
    /// prices, paid in cash on saving.
    /// </summary>
    public class WarehouseProOperation
    {
        public readonly WarehousePro whPro;

        public operations baseOperation { get; }
        public InvalidValue? InvalidData { get; private set; }
        private (TPaymentType Type, double Sum)? payment;

        protected WarehouseProOperation(WarehousePro whPro, operations baseOperation)
        {
            this.whPro = whPro;
            this.baseOperation = baseOperation;
            baseOperation.OperatorID = whPro.users.User.ID > 0 ? whPro.users.User.ID : 1;
        }

        public string Note { get { return baseOperation.DocNote; } set { baseOperation.DocNote = value; } }
        public DateTime DocDate { get { return baseOperation.DocDate; } set { baseOperation.DocDate = value; } }
        public int DocNumber => baseOperation.DocNumber;
        public int RowCount => baseOperation.OperationTable.Rows.Count;

        /// <summary>Sets the operation's partner and location.</summary>
        public void Init(TPartner partner, TObject location)
        {
            baseOperation.PartnerID = partner.ID;
            baseOperation.ObjectID = location.ID;
        }

        /// <summary>
        /// Adds a line of the good with this ID at price (without one, the good's own price); option1
        /// is the line's lot, options 2 and 3 go to its note.
        /// </summary>
        public bool AddByID(int goodID, double quantity, double price = double.NaN, string option1 = "", string option2 = "", string option3 = "")
        {
            if (whPro.goods.Find(goodID) != Telbebex.Nomenclatures.INomenclature.SearchResultsType.rtFind) return false;
            TGood good = whPro.goods.Good;
            bool receives = baseOperation.StoreSign > 0 && baseOperation.OperType != TOperType.otReturn;
            baseOperation.AddOperationRow(new OperationData
            {
                GoodID = good.ID, Code = good.Code, Name = good.Name, Measure = good.Measure1, Barcode1 = good.BarCode1, Catalog1 = good.Catalog1,
                Quantity = quantity, VATValue = good.VATValue, StoreQuantity = good.Qtty,
                PriceIn = receives && !double.IsNaN(price) ? price : good.PriceIn,
                PriceOut = !receives && !double.IsNaN(price) ? price : good.PriceOut1,
                Lot = option1, LotID = string.IsNullOrEmpty(option1) ? 0 : Convert.ToInt32(whPro.dbApp.ExecuteScalar(
                    "SELECT COALESCE(MIN(lots.ID), 0) FROM lots, store WHERE store.LotID = lots.ID AND store.GoodID = ? AND lots.Lot = ?", good.ID, option1)),
                Note = string.Join(" ", new[] { option2, option3 }.Where(o => !string.IsNullOrEmpty(o))),
            });
            return true;
        }

        /// <summary>Adds a line of the good with this ID at price less a discount in percent.</summary>
        public bool AddByID(int goodID, double quantity, double price, double discount)
        {
            if (!AddByID(goodID, quantity, price * (1 - discount / 100))) return false;
            baseOperation.OperationTable.Rows[RowCount - 1]["Discount"] = discount;
            return true;
        }

        /// <summary>
        /// Adds a line of the good with this ID bought at priceIn and sold at priceOut; the price the
        /// operation is paid at is less a discount in percent.
        /// </summary>
        public bool AddByID(int goodID, double quantity, double priceIn, double discount, double priceOut)
        {
            bool receives = baseOperation.StoreSign > 0 && baseOperation.OperType != TOperType.otReturn;
            if (!AddByID(goodID, quantity, receives ? priceIn : priceOut, discount)) return false;
            baseOperation.OperationTable.Rows[RowCount - 1][receives ? "PriceOut" : "PriceIn"] = receives ? priceOut : priceIn;
            return true;
        }

        /// <summary>Adds a line of the good with this code at its own price.</summary>
        public bool AddByCode(string code, double quantity)
        {
            whPro.goods.Load(false);
            DataRow good = whPro.goods.NomenclatureDataSet.Tables[0].AsEnumerable().FirstOrDefault(r => r["Code"] as string == code);
            return good != null && AddByID(Convert.ToInt32(good["ID"]), quantity);
        }

        /// <summary>Has the operation paid by this payment type, for this sum, when it is saved.</summary>
        public void Payment(TPaymentType type, double sum)
        {
            payment = (type, sum);
        }

        public void Clear()
        {
            baseOperation.ClearOperation();
            payment = null;
            InvalidData = null;
        }

        /// <summary>Saves the operation, paid as Payment set (else in cash for its total), and moves the store.</summary>
        public bool Save()
        {
            if (!baseOperation.Validate())
            {
                InvalidData = new InvalidValue { ColumnName = baseOperation.OperationTable.Rows.Count == 0 ? "GoodID" : baseOperation.ObjectID <= 0 ? "ObjectID" : "PartnerID", Message = baseOperation.InvalidData.Message };
                return false;
            }
            if (baseOperation.Options.HasPayment)
            {
                baseOperation.InitPayment(true, baseOperation.GetSupposedNextAcct());
                baseOperation.Payment.PaymentTable.Rows[0]["Qtty"] = payment?.Sum ?? baseOperation.SumToPay;
                baseOperation.Payment.PaymentTable.Rows[0]["Type"] = (int)(payment?.Type ?? TPaymentType.Cash);
            }
            InvalidData = null;
            return baseOperation.Save(true);
        }
    }

    /// <summary>A location of the warehouse as a server offers it for choosing.</summary>
    public class WhObject
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }

    public class DeliveryOperation : WarehouseProOperation
    {
        public DeliveryOperation(WarehousePro whPro) : base(whPro, new Delivery(whPro.dbApp, whPro.dbApp, whPro.config)) { }
    }

    public class SaleOperation : WarehouseProOperation
    {
        public SaleOperation(WarehousePro whPro) : base(whPro, new Sale(whPro.dbApp, whPro.dbApp, whPro.config, TOperType.Sale)) { }
    }

    /// <summary>Goods a client brings back: they return to the store and their price is paid back.</summary>
    public class RefundOperation : WarehouseProOperation
    {
        public RefundOperation(WarehousePro whPro) : base(whPro, new Sale(whPro.dbApp, whPro.dbApp, whPro.config, TOperType.otReturn)) { }
    }

    public class OrderOperation : WarehouseProOperation
    {
        public OrderOperation(WarehousePro whPro) : base(whPro, whPro.order = new Order(whPro.dbApp, whPro.dbApp, whPro.config)) { }
    }
}
