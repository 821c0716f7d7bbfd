using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using SelnoLor.Models;
using SelnoLor.Models.WhProDB;
using Telbebex.Operations;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Operations;
using static Telbebex.Common.CommonModule;
using WhObject = SelnoLor.Models.WhObject;

namespace SelnoLor.Helper
{
    /// <summary>
    /// The manager's side in the warehouse. A posting's sale is a sale whose rows carry the
    /// posting number as their note, with a row of the transport service good for the delivery
    /// cost (at a negative price); it is paid when its payment is no longer due (Mode -1).
    /// </summary>
    public static class DbHelper
    {
        private static Telbebex.Data.Database Db => GlobalData.WHPro.dbApp;

        public static ObservableCollection<RegistrationObject> RegistrationObjects => List<RegistrationObject>("SELECT ID, Company AS Name FROM registration WHERE Deleted = 0");

        public static RegistrationObject DefaultRegistrationRow =>
            List<RegistrationObject>("SELECT ID, Company AS Name FROM registration WHERE IsDefault <> 0").FirstOrDefault() ?? new RegistrationObject();

        public static ObservableCollection<Operator> Operators => List<Operator>("SELECT ID, Name FROM users WHERE Deleted = 0");

        public static ObservableCollection<WhObject> WhObjects => List<WhObject>("SELECT ID, Name FROM objects WHERE Deleted = 0");

        public static ObservableCollection<PaymentType> PaymentTypes => List<PaymentType>("SELECT ID, Name FROM paymenttypes");

        /// <summary>The service good of the sales' delivery cost.</summary>
        public static GoodRow transportService => ServiceGood("Транспортные расходы");

        /// <summary>The service good of what Ozon takes for a posting.</summary>
        public static GoodRow ozonCommission => ServiceGood("Комиссия Ozon");

        private static ObservableCollection<T> List<T>(string sql) where T : WhListItem, new() =>
            new ObservableCollection<T>(Db.ExecuteDataset(sql).Tables[0].AsEnumerable().Select(r => new T { Id = Convert.ToInt32(r["ID"]), Name = r["Name"] as string }));

        /// <summary>The good of this name, made when there is none.</summary>
        private static GoodRow ServiceGood(string name)
        {
            GoodRow good = GoodRow.LoadGoodRowByName(name);
            if (good != null) return good;
            var goods = GlobalData.WHPro.goods;
            goods.Good = new TGood { Code = (goods.GetMaxCode() + 1).ToString(), Name = name, DisplayName = name, Measure1 = "шт.", VATGroupID = 1, GroupID = 1 };
            goods.Add(false);
            return GoodRow.GetGoodRow(goods.Good.ID);
        }

        /// <summary>Makes a product a new good, at its Ozon price; its ID, 0 when it could not be added.</summary>
        public static int AddProductToDB(PostingProductInfo product)
        {
            var goods = GlobalData.WHPro.goods;
            goods.Good = new TGood
            {
                Code = (goods.GetMaxCode() + 1).ToString(), Name = product.Name, DisplayName = product.Name, Catalog1 = product.OfferId, Measure1 = "шт.",
                PriceOut1 = product.Price, VATGroupID = 1, GroupID = 1,
            };
            return goods.Add(false) ? goods.Good.ID : 0;
        }

        /// <summary>Makes a name the alias of a good, in place of the good it named before.</summary>
        public static void SetAliasForGoodID(int goodId, string alias)
        {
            if (Db.ExecuteNonQuery("UPDATE goodsaliases SET GoodID = ? WHERE Alias = ?", goodId, alias) == 0)
                Db.ExecuteNonQuery("INSERT INTO goodsaliases (GoodID, Alias) VALUES (?, ?)", goodId, alias);
        }

        /// <summary>Adds the posting's customer as a partner, who the posting is then sold to; its ID, 0 when it could not be added.</summary>
        public static int AddPartnerToDB(PostingInfo posting)
        {
            var partners = GlobalData.WHPro.partners;
            partners.Partner = new TPartner { Company = posting.Customer, DisplayCompany = posting.Customer, GroupID = 1 };
            if (!partners.Validate() || !partners.Add(false)) return 0;
            posting.WhPartnerRow = PartnerRow.LoadPartnerRowByName(posting.Customer);
            return partners.Partner.ID;
        }

        /// <summary>
        /// Writes the posting's sale to its partner from the chosen location, by the chosen
        /// operator: its products at their Ozon prices (in lot mode from the lots of their plans)
        /// and the delivery cost, with a payment of the chosen type due for the total.
        /// </summary>
        public static bool AddSaleOperationToDB(PostingInfo posting)
        {
            GlobalData.WHPro.goods.Load();
            var sale = new SaleOperation(GlobalData.WHPro);
            operations operation = sale.baseOperation;
            operation.PartnerID = posting.WhPartnerRow.Id;
            operation.ObjectID = SessionDataManager.CurrentWhObject.Id;
            operation.OperatorID = SessionDataManager.CurrentOperator.Id;
            operation.DocNote = posting.PostingNumber;
            bool added = true;
            foreach (var product in posting.ProductInfos)
            {
                if (!SessionDataManager.IsLotDb)
                {
                    added &= sale.AddByID(product.WhGoodRow.Id, product.Quantity, product.Price);
                    continue;
                }
                foreach (var lot in product.LotPlanList.Where(l => l.CurrentQtty > 0))
                {
                    added &= sale.AddByID(product.WhGoodRow.Id, lot.CurrentQtty, product.Price);
                    operation.OperationTable.Rows[sale.RowCount - 1]["LotID"] = lot.LotId;
                }
            }
            added &= sale.AddByID(transportService.Id, 1, -double.Parse(posting.Delivery_price));
            if (!added) return false;
            operation.InitPayment(false, 0);
            operation.Payment.PaymentTable.Rows[0]["Qtty"] = MIRound(operation.OperationTable.AsEnumerable().Sum(r => r.Field<double>("Quantity") * r.Field<double>("PriceOut")), 2);
            operation.Payment.PaymentTable.Rows[0]["Type"] = SessionDataManager.CurrentPaymentType.Id;
            return operation.Save(true);
        }

        /// <summary>Adds what Ozon takes for the posting to its sale, as a row of the commission good at a negative price.</summary>
        public static bool AddOzonCommissionToSale(int acct, double commission)
        {
            List<OperationRow> rows = OperationRow.LoadOperationRowByAcct(acct, (int)TOperType.Sale);
            if (rows.Count == 0) return false;
            var sale = new SaleOperation(GlobalData.WHPro);
            operations operation = sale.baseOperation;
            operation.DocNumber = acct;
            operation.PartnerID = rows[0].PartnerId;
            operation.ObjectID = rows[0].ObjectId;
            operation.OperatorID = rows[0].OperatorId;
            operation.DocNote = rows[0].Note;
            operation.DocDate = rows[0].Date;
            operation.Options.HasPayment = false;
            return sale.AddByID(ozonCommission.Id, 1, -commission) && operation.Save(true);
        }

        /// <summary>Takes the goods off a sale, back into their stock, leaving its costs.</summary>
        public static bool ClearGoodsFromSale(int acct)
        {
            List<OperationRow> rows = OperationRow.LoadOperationRowByAcct(acct, (int)TOperType.Sale);
            int transport = transportService.Id, commission = ozonCommission.Id;
            foreach (OperationRow row in rows.Where(r => r.GoodId != transport && r.GoodId != commission))
            {
                Db.ExecuteNonQuery("UPDATE store SET Qtty = Qtty + ? WHERE ObjectID = ? AND GoodID = ? AND (? = 0 OR LotID = ?)", row.Qtty, row.ObjectId, row.GoodId, row.LotId, row.LotId);
                Db.ExecuteNonQuery("DELETE FROM operations WHERE ID = ?", row.Id);
            }
            return rows.Count > 0;
        }

        /// <summary>Makes a sale's due payment paid today, for the sale's total.</summary>
        public static bool CompletePayment(int acct)
        {
            double total = Convert.ToDouble(Db.ExecuteScalar("SELECT SUM(Qtty * PriceOut) FROM operations WHERE OperType = ? AND Acct = ?", (int)TOperType.Sale, acct));
            return Db.ExecuteNonQuery("UPDATE payments SET Qtty = ?, Mode = 1, Date = ? WHERE OperType = ? AND Acct = ? AND Mode = -1",
                MIRound(total, 2), DateTime.Today, (int)TOperType.Sale, acct) > 0;
        }

        /// <summary>The numbers of the postings whose sales are not paid yet.</summary>
        public static List<string> GetUnpaidOzonPostingNumbers() =>
            Db.ExecuteDataset("SELECT DISTINCT o.Note FROM operations o JOIN payments p ON p.OperType = o.OperType AND p.Acct = o.Acct " +
                "WHERE o.OperType = ? AND o.GoodID = ? AND p.Mode = -1", (int)TOperType.Sale, transportService.Id).Tables[0].AsEnumerable().Select(r => r["Note"] as string).ToList();

        /// <summary>Finds the posting's partner and its sale: the sale's number, delivery cost and whether it is paid.</summary>
        internal static void FillWhData(PostingInfo posting)
        {
            posting.WhPartnerRow = PartnerRow.LoadPartnerRowByName(posting.Customer);
            int transport = transportService.Id;
            object acct = Db.ExecuteScalar("SELECT MAX(Acct) FROM operations WHERE OperType = ? AND GoodID = ? AND Note = ?", (int)TOperType.Sale, transport, posting.PostingNumber);
            if (acct == null || acct is DBNull) return;
            posting.Acct = acct.ToString();
            // 0 - price, so that no cost reads "0.00", not "-0.00".
            posting.Delivery_price = (0 - OperationRow.LoadOperationRowByAcct(Convert.ToInt32(acct), (int)TOperType.Sale).First(r => r.GoodId == transport).PriceOut).ToString("F");
            posting.PaymentCompleted = Convert.ToInt32(Db.ExecuteScalar("SELECT COUNT(*) FROM payments WHERE OperType = ? AND Acct = ? AND Mode = -1", (int)TOperType.Sale, acct)) == 0;
        }
    }
}
