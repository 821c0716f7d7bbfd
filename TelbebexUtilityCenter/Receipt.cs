using System;
using System.Collections.Generic;
using System.Linq;
using Telbebex.WarehousePro;
using TelbebexUtilityCenter.Operations;
using static Telbebex.Common.CommonModule;

namespace TelbebexUtilityCenter
{
    /// <summary>What a fiscal receipt is: a sale, or the storno of a printed one.</summary>
    public enum MIReceiptType { mirtSale, mirtVoided }

    /// <summary>Where a receipt stands: made, printed, or its sale stored.</summary>
    public enum ReceiptStatus { rsNew, rsReceiptPrinted, rsXMLImported }

    /// <summary>A line of a receipt; TaxNumber is the VAT group's code, TaxValue its rate in percent.</summary>
    public class ReceiptItem
    {
        public string Name = "";
        public decimal Price, Quantity, TaxValue;
        public int TaxNumber;
    }

    /// <summary>A fiscal receipt of a server (CreatorID) and the unique sale number it was printed with.</summary>
    public class Receipt
    {
        public string CreatorID = "";
        public MIReceiptType ReceiptType;
        public ReceiptStatus Status;
        public List<ReceiptItem> ReceiptItems = new List<ReceiptItem>();
        public UniqueSaleNumber USN;
    }

    /// <summary>
    /// The unique sale number of a sale in the SUPTO regime: the fiscal printer's number, the
    /// operator's code and the sale's sequence number, e.g. DT000001-0001-0000001.
    /// </summary>
    public class UniqueSaleNumber
    {
        public string USNString { get; }

        public UniqueSaleNumber(string usn)
        {
            USNString = usn;
        }

        /// <summary>Writes the number to the warehouse's internal log (marked when its receipt was voided).</summary>
        public void SaveUniqueSaleNumberIntoInternalLog(string usn, bool voided)
        {
            GlobalData.ExecuteNonQuery("INSERT INTO internallog (Message) VALUES (?)", "USN " + usn + (voided ? " voided" : ""));
        }

        /// <summary>Links the number to the saved operation in the ECR receipts.</summary>
        public void SaveUniqueSaleNumberIntoECRReceipts(WarehouseProOperation operation)
        {
            GlobalData.ExecuteNonQuery("INSERT INTO ecrreceipts (OperType, Acct, ReceiptDate, Description, Total, UserID, UserRealTime) VALUES (?, ?, ?, ?, ?, ?, ?)",
                (int)operation.baseOperation.OperType, operation.DocNumber, operation.DocDate, USNString, operation.baseOperation.SumToPay, operation.baseOperation.OperatorID, DateTime.Now);
        }
    }

    public static partial class GlobalData
    {
        /// <summary>Receipts that servers have made and not yet printed.</summary>
        public static List<Receipt> Receipts { get; } = new List<Receipt>();

        /// <summary>The next unique sale number: the fiscal printer's number, the user's code and the next ECR receipt's number.</summary>
        public static UniqueSaleNumber GenerateUSN(string creatorID)
        {
            var wrapper = new HardwareWrapper(WHPro.dbApp, WHPro.config);
            string device = wrapper.IsConnectedFP() ? wrapper.GetFPSerial() : "";
            int next = Convert.ToInt32(ExecuteScalar("SELECT COUNT(*) FROM ecrreceipts")) + 1;
            return new UniqueSaleNumber(string.Format("{0}-{1:0000}-{2:0000000}", device.PadLeft(8, '0'), Math.Max(WHPro.users.User.ID, 1), next));
        }

        /// <summary>
        /// Prints a receipt on the warehouse's fiscal printer: the one given, or, when it has no lines,
        /// the receipt its server (CreatorID) made last, which then takes its place. A voided receipt
        /// is printed as a storno. The receipt then holds its unique sale number; false when the
        /// printer does not print it.
        /// </summary>
        public static bool ReceiptIsPrinted(ref Receipt receipt)
        {
            string creator = receipt.CreatorID;
            if (receipt.ReceiptItems.Count == 0)
            {
                Receipt made = Receipts.LastOrDefault(r => r.CreatorID == creator);
                if (made == null) return false;
                Receipts.Remove(made);
                receipt = made;
            }
            if (receipt.USN == null)
                receipt.USN = GenerateUSN(creator);
            var cash = new CashReceipt();
            foreach (ReceiptItem item in receipt.ReceiptItems)
                cash.ReceiptLines.Add(new ReceiptLine { Name = item.Name, Price = (double)item.Price, Quantity = (double)item.Quantity, VATCode = item.TaxNumber.ToString(), VATValue = (double)item.TaxValue / 100 });
            cash.Total = cash.PaidCash = MIRound(cash.ReceiptLines.Sum(l => l.Price * l.Quantity), 2);
            var data = new ECRReceipt();
            data.SourceDocs.Add(new ReceiptSource { OperType = receipt.ReceiptType == MIReceiptType.mirtVoided ? TOperType.otReturn : TOperType.Sale, UniqueSerialNumber = receipt.USN.USNString });
            if (new HardwareWrapper(WHPro.dbApp, WHPro.config).PrintReceipt(cash, data, false) != PrintResult.OK)
                return false;
            receipt.Status = ReceiptStatus.rsReceiptPrinted;
            return true;
        }
    }
}
