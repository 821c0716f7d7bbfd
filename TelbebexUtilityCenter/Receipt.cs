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
    /// <summary>What a receipt does: sells its lines, or reverses (refunds) a receipt already printed.</summary>
    public enum MIReceiptType { Sale, SaleOperReceipt = Sale, Reversal }

    /// <summary>Where a receipt is on its way from the server to the fiscal printer and the database.</summary>
    public enum ReceiptStatus { Pending, WasPrinted, Printed, Done, LoggedIntoDBMS }

    /// <summary>A line of a receipt: TaxNumber is the printer's VAT group, TaxValue its rate in percent.</summary>
    public class ReceiptItem
    {
        public string Name;
        public decimal Price, Quantity, TaxValue;
        public int TaxNumber;
    }

    /// <summary>
    /// A fiscal receipt that a server (CreatorID, its name) queues for the printer in SUPTO mode
    /// (GlobalData.Receipts); once printed, USN holds its unique sale number.
    /// </summary>
    public class Receipt
    {
        public string CreatorID = "";
        public MIReceiptType ReceiptType;
        public ReceiptStatus Status;
        public List<ReceiptItem> ReceiptItems { get; } = new List<ReceiptItem>();
        public UniqueSaleNumber USN { get; internal set; } = new UniqueSaleNumber(new ECRReceipt());
    }

    /// <summary>
    /// The unique sale number (УНП) of a printed receipt, with the printer's receipt data, and its
    /// records: the internal log and the receipt row (ecrreceipts) of the document it was printed for.
    /// </summary>
    public class UniqueSaleNumber
    {
        private readonly ECRReceipt data;

        public UniqueSaleNumber(ECRReceipt data)
        {
            this.data = data;
        }

        public string USNString => data.Description ?? "";

        public void SaveUniqueSaleNumberIntoInternalLog(string usn)
        {
            GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO internallog (Message) VALUES (?)", usn);
        }

        public void SaveUniqueSaleNumberIntoECRReceipts(operations operation)
        {
            double total = operation.OperationTable.AsEnumerable().Sum(r => Convert.ToDouble(r["Quantity"]) * Convert.ToDouble(r["PriceOut"]));
            GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO ecrreceipts (OperType, Acct, ReceiptID, ReceiptDate, ReceiptType, ECRID, Description, Total, UserID, UserRealTime) " +
                "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", (int)operation.OperType, operation.DocNumber, data.ReceiptID.ToString(), data.ReceiptDate, (int)data.ReceiptType,
                data.ECRID ?? "", USNString, total, operation.OperatorID, DateTime.Now);
        }

        public void SaveUniqueSaleNumberIntoECRReceipts(WarehouseProOperation operation)
        {
            SaveUniqueSaleNumberIntoECRReceipts(operation.baseOperation);
        }
    }
}
