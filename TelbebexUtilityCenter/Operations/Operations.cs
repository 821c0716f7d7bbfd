using System;
using System.Data;
using System.Linq;
using Telbebex.Data;
using Telbebex.Setup;
using static Telbebex.Common.CommonModule;

namespace Telbebex.Operations
{
    /// <summary>One line of an operation: a good, its quantity and prices.</summary>
    public class OperationData
    {
        public string Location, Code, Barcode1, Catalog1, Name, Measure, Note, Lot;
        public int GoodID, CurrencyID = 1;
        /// <summary>The lot the line takes or brings (store.LotID); 0: none in particular.</summary>
        public int LotID;
        public double Quantity, Discount, PriceIn, PriceOut, VATValue, Ratio = 1, CurrencyRate = 1, StoreQuantity;
        public bool IsRecipe, IsFixedPrice;
        public DateTime ProductionDate, EndDate;
    }

    public class OperationOptions
    {
        /// <summary>Whether the operation is paid (Payment is saved with it).</summary>
        public bool HasPayment;
    }

    /// <summary>Why an operation is not valid.</summary>
    public class InvalidOperationData
    {
        public string Message = "";
    }

    /// <summary>The payments of an operation: rows of Qtty, Type (payment type), Mode (1 paid, -1 due) and Date.</summary>
    public class OperationPayment
    {
        public DataTable PaymentTable { get; } = new DataTable("Payments");

        public OperationPayment()
        {
            PaymentTable.Columns.Add("Qtty", typeof(double));
            PaymentTable.Columns.Add("Type", typeof(int));
            PaymentTable.Columns.Add("Mode", typeof(int));
            PaymentTable.Columns.Add("Date", typeof(DateTime));
        }
    }

    /// <summary>
    /// A warehouse operation of one type: its lines, partner, location, operator and payments,
    /// saved as one document (Acct) of operations rows that move the store's quantities, with its
    /// payments rows.
    /// </summary>
    public class operations
    {
        private readonly Database dbApp;
        private readonly Configuration config;

        public TOperType OperType { get; }
        public int PartnerID { get; set; }
        public int ObjectID { get; set; }
        public int OperatorID { get; set; }
        public DateTime DocDate { get; set; } = DateTime.Today;
        public string DocNote { get; set; } = "";
        /// <summary>The document's number: the next one of its type unless set before Save.</summary>
        public int DocNumber { get; set; }
        /// <summary>The number of the document the operation comes from (SrcDocID).</summary>
        public int[] DocSourceNumber { get; } = new int[1];
        public DataTable OperationTable { get; } = new DataTable("Operations");
        public OperationOptions Options { get; }
        public OperationPayment Payment { get; private set; } = new OperationPayment();
        public InvalidOperationData InvalidData { get; } = new InvalidOperationData();

        public operations(Database dbApp, Database dbReplication, Configuration config, TOperType operType)
        {
            this.dbApp = dbApp;
            this.config = config;
            OperType = operType;
            Options = new OperationOptions { HasPayment = StoreSign != 0 };
            foreach (var field in typeof(OperationData).GetFields())
                OperationTable.Columns.Add(field.Name, field.FieldType);
        }

        /// <summary>How the operation moves the store: +1 receives goods, -1 gives them out, 0 neither.</summary>
        public int StoreSign
        {
            get
            {
                switch (OperType)
                {
                    case TOperType.Delivery: case TOperType.otDeliveryConsig: case TOperType.otDeliveryProductionFromStock:
                    case TOperType.otDeliveryConsigAcct: case TOperType.otReturn:
                        return 1;
                    case TOperType.Sale: case TOperType.otGoodsWriteOff: case TOperType.otWaste: case TOperType.otDeliveryBack:
                        return -1;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>The lines' total: quantities at their delivery prices when the operation receives goods, else at their sale prices.</summary>
        public double SumToPay
        {
            get
            {
                string price = StoreSign > 0 && OperType != TOperType.otReturn ? "PriceIn" : "PriceOut";
                return MIRound(OperationTable.AsEnumerable().Sum(r => r.Field<double>("Quantity") * r.Field<double>(price)), 2);
            }
        }

        public void ClearOperation()
        {
            OperationTable.Rows.Clear();
            Payment = new OperationPayment();
            InvalidData.Message = "";
            DocNumber = 0;
        }

        public void AddOperationRow(OperationData data)
        {
            DataRow row = OperationTable.NewRow();
            foreach (var field in typeof(OperationData).GetFields())
                row[field.Name] = field.GetValue(data) ?? (object)DBNull.Value;
            OperationTable.Rows.Add(row);
        }

        /// <summary>The document number the operation gets when it is saved now.</summary>
        public int GetSupposedNextAcct()
        {
            return Convert.ToInt32(dbApp.ExecuteScalar("SELECT COALESCE(MAX(Acct), 0) + 1 FROM operations WHERE OperType = ?", (int)OperType));
        }

        /// <summary>Starts the payments with one row of the document's date; paid sets Mode 1, else -1 (due).</summary>
        public void InitPayment(bool paid, long acct)
        {
            Payment = new OperationPayment();
            Payment.PaymentTable.Rows.Add(0.0, (int)TPaymentType.Cash, paid ? 1 : -1, DocDate);
        }

        public bool Validate()
        {
            if (OperationTable.Rows.Count == 0) InvalidData.Message = "The operation has no lines.";
            else if (ObjectID <= 0) InvalidData.Message = "The operation has no location.";
            else if (StoreSign != 0 && PartnerID <= 0) InvalidData.Message = "The operation has no partner.";
            else InvalidData.Message = "";
            return InvalidData.Message.Length == 0;
        }

        /// <summary>
        /// Saves the operation as the next document of its type: a row per line, the lines' goods
        /// moved in the location's store (when updateStore), and the payments. DocNumber is then
        /// the document's number.
        /// </summary>
        public bool Save(bool updateStore)
        {
            if (!Validate()) return false;
            int acct = DocNumber > 0 ? DocNumber : GetSupposedNextAcct();
            DateTime now = DateTime.Now;
            foreach (DataRow line in OperationTable.Rows)
            {
                double qtty = Convert.ToDouble(line["Quantity"]), vat = Convert.ToDouble(line["VATValue"]);
                double priceIn = Convert.ToDouble(line["PriceIn"]), priceOut = Convert.ToDouble(line["PriceOut"]);
                int goodID = Convert.ToInt32(line["GoodID"]), lotID = Convert.ToInt32(line["LotID"]);
                dbApp.ExecuteNonQuery("INSERT INTO operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VatIn, VatOut, " +
                    "Discount, CurrencyID, CurrencyRate, LotID, Note, SrcDocID, Date, UserRealTime, Lot) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                    (int)OperType, acct, goodID, PartnerID, ObjectID, OperatorID, qtty, StoreSign, priceIn, priceOut, VatOf(priceIn, vat), VatOf(priceOut, vat),
                    line["Discount"], line["CurrencyID"], line["CurrencyRate"], lotID, line["Note"] is string note && note.Length > 0 ? note : DocNote, DocSourceNumber[0], DocDate, now, line["Lot"] as string ?? "");
                if (!updateStore || StoreSign == 0) continue;
                int storeID = Convert.ToInt32(dbApp.ExecuteScalar("SELECT COALESCE(MIN(ID), 0) FROM store WHERE ObjectID = ? AND GoodID = ? AND (? = 0 OR LotID = ?)", ObjectID, goodID, lotID, lotID));
                if (storeID == 0)
                    dbApp.ExecuteNonQuery("INSERT INTO store (ObjectID, GoodID, LotID, Qtty) VALUES (?, ?, ?, ?)", ObjectID, goodID, lotID > 0 ? lotID : 1, StoreSign * qtty);
                else
                    dbApp.ExecuteNonQuery("UPDATE store SET Qtty = Qtty + ? WHERE ID = ?", StoreSign * qtty, storeID);
            }
            if (Options.HasPayment)
                foreach (DataRow payment in Payment.PaymentTable.Rows)
                    dbApp.ExecuteNonQuery("INSERT INTO payments (OperType, Acct, PartnerID, ObjectID, UserID, Qtty, Mode, Sign, Type, Date, EndDate, UserRealTime) " +
                        "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", (int)OperType, acct, PartnerID, ObjectID, OperatorID, payment["Qtty"], payment["Mode"],
                        -StoreSign, payment["Type"], payment["Date"], payment["Date"], now);
            DocNumber = acct;
            return true;
        }

        /// <summary>The VAT in a price: taken out of it when prices include VAT, added on top otherwise.</summary>
        private double VatOf(double price, double vat)
        {
            return config.VATPrice ? price * vat / (1 + vat) : price * vat;
        }
    }

    public class Delivery : operations
    {
        public Delivery(Database dbApp, Database dbReplication, Configuration config) : base(dbApp, dbReplication, config, TOperType.Delivery) { }
    }

    public class Sale : operations
    {
        public Sale(Database dbApp, Database dbReplication, Configuration config, TOperType operType) : base(dbApp, dbReplication, config, operType) { }
    }

    public class Order : operations
    {
        public Order(Database dbApp, Database dbReplication, Configuration config) : base(dbApp, dbReplication, config, TOperType.Order) { }
    }
}
