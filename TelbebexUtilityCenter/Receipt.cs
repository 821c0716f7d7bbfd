using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Telbebex.Operations;
using Telbebex.WarehousePro;
using TelbebexUtilityCenter.Operations;
using static Telbebex.Common.CommonModule;

namespace TelbebexUtilityCenter
{
    /// <summary>What a receipt does: sells its lines, or reverses (voids, refunds) a receipt already printed.</summary>
    public enum MIReceiptType { Sale, SaleOperReceipt = Sale, mirtSale = Sale, Reversal, mirtVoided = Reversal }

    /// <summary>Where a receipt is on its way from the server to the fiscal printer and the database.</summary>
    public enum ReceiptStatus { Pending, rsNew = Pending, WasPrinted, Printed, rsReceiptPrinted = Printed, Done, LoggedIntoDBMS, rsXMLImported = LoggedIntoDBMS }

    /// <summary>A line of a receipt: TaxNumber is the printer's VAT group, TaxValue its rate in percent.</summary>
    public class ReceiptItem
    {
        public string Name = "";
        public decimal Price, Quantity, TaxValue;
        public int TaxNumber;
    }

    /// <summary>
    /// A fiscal receipt that a server (CreatorID, its name) makes for the printer in SUPTO mode
    /// (GlobalData.Receipts); once printed, USN holds its unique sale number.
    /// </summary>
    public class Receipt
    {
        public string CreatorID = "";
        public MIReceiptType ReceiptType;
        public ReceiptStatus Status;
        public List<ReceiptItem> ReceiptItems { get; } = new List<ReceiptItem>();
        public UniqueSaleNumber USN { get; set; }
    }

    /// <summary>
    /// The unique sale number (УНП) of a sale: the printer's receipt data it was printed with, or a
    /// number made for it; and its records: the internal log and the receipt row (ecrreceipts) of
    /// the document it was printed for.
    /// </summary>
    public class UniqueSaleNumber
    {
        private readonly ECRReceipt data;

        public UniqueSaleNumber(ECRReceipt data)
        {
            this.data = data;
        }

        public UniqueSaleNumber(string usn) : this(new ECRReceipt { Description = usn }) { }

        public string USNString => data.Description ?? "";

        /// <summary>Writes the number to the warehouse's internal log (marked when its receipt was voided).</summary>
        public void SaveUniqueSaleNumberIntoInternalLog(string usn, bool voided = false)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO internallog (Message) VALUES (?)", voided ? usn + " voided" : usn);
        }

        public void SaveUniqueSaleNumberIntoECRReceipts(operations operation)
        {
            double total = operation.OperationTable.AsEnumerable().Sum(r => Convert.ToDouble(r["Quantity"]) * Convert.ToDouble(r["PriceOut"]));
            GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO ecrreceipts (OperType, Acct, ReceiptID, ReceiptDate, ReceiptType, ECRID, Description, Total, UserID, UserRealTime) " +
                "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", (int)operation.OperType, operation.DocNumber, data.ReceiptID.ToString(),
                data.ReceiptDate.Year < 1900 ? operation.DocDate : data.ReceiptDate, (int)data.ReceiptType, data.ECRID ?? "", USNString, total, operation.OperatorID, DateTime.Now);
        }

        public void SaveUniqueSaleNumberIntoECRReceipts(WarehouseProOperation operation)
        {
            SaveUniqueSaleNumberIntoECRReceipts(operation.baseOperation);
        }
    }

    public static partial class GlobalData
    {
        /// <summary>The next unique sale number: the fiscal printer's number, the user's code and the next ECR receipt's number.</summary>
        public static UniqueSaleNumber GenerateUSN(string creatorID)
        {
            var wrapper = new HardwareWrapper(WHPro.dbApp, WHPro.config);
            string device = wrapper.IsConnectedFP() ? wrapper.GetFPSerial() : "";
            int next = Convert.ToInt32(ExecuteScalar("SELECT COUNT(*) FROM ecrreceipts")) + 1;
            return new UniqueSaleNumber(string.Format("{0}-{1:0000}-{2:0000000}", device.PadLeft(8, '0'), Math.Max(WHPro.users.User.ID, 1), next));
        }
    }
}
