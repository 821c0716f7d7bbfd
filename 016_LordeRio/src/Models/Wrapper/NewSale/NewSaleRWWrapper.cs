/*
 * Wraps a sale model so it can be edited with change tracking. Nearly every field is read and
 * written through the base class by a string key, and most fields also expose the value the base
 * reports as original and whether it reports a change. The two Initialize overrides reject a model
 * whose ItemList or Receipt is null, wrap each item and the receipt, and register them with the
 * base. RecalcTotalValues works out the item count, per-category taxable sums, fixed tax rates,
 * tax amounts and totals from the wrapped items and writes them back through the same setters.
 * Validate checks the header fields for presence and length and gives one result for each rule
 * that fails.
 */
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.NewSale;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace LordeRio.Models.Wrapper.NewSale
{
    /// <summary>
    /// Read-write wrapper over the sale model. Its scalar properties hold no storage of their own;
    /// each one passes a key string to the base class's GetValue, SetValue, GetOriginalValue or
    /// GetIsChanged.
    /// </summary>
    public class NewSaleRWWrapper : ModelWrapper<WrapModel.NewSale.NewSale>
    {
        public NewSaleRWWrapper(WrapModel.NewSale.NewSale model) : base(model)
        {
        }

        /// <summary>
        /// Only a null ItemList is rejected. An empty list is accepted and gives an empty tracked
        /// collection, so RecalcTotalValues then produces zero sums.
        /// </summary>
        protected override void InitializeCollectionProperties(WrapModel.NewSale.NewSale model)
        {
            if (model.ItemList == null)
            {
                // The second argument names the offending member as the exception's parameter
                // name, although the member belongs to the model and is not a method parameter.
                throw new ArgumentException("ItemList cant be null", "ItemList");
            }

            // Wraps each model item in its own NewSaleItemInfoRWWrapper, in the model list's
            // order, so the tracked collection and the model list start with matching positions.
            ItemList = new ChangeTrackingCollection<NewSaleItemInfoRWWrapper>(
              model.ItemList.Select(e => new NewSaleItemInfoRWWrapper(e)));
            // Must come after the assignment above, because it receives the collection that was
            // just built together with the raw model list it was built from.
            RegisterCollection(ItemList, model.ItemList);
        }

        /// <summary>
        /// As with ItemList, a missing Receipt stops the wrapper from being built at all, so the
        /// Receipt property is never left null by this method.
        /// </summary>
        protected override void InitializeComplexProperties(WrapModel.NewSale.NewSale model)
        {
            if (model.Receipt == null)
            {
                throw new ArgumentException("Receipt cant be null", "Receipt");
            }

            Receipt = new NewSaleReceiptWrapper(model.Receipt);
            // Registers the receipt wrapper that was just created with the base class. Swapping
            // the order of these two lines would register null.
            RegisterComplex(Receipt);
        }

        /// <summary>
        /// The private setter means Receipt is assigned only inside InitializeComplexProperties.
        /// Callers edit the receipt through the wrapper's own members and cannot replace it.
        /// </summary>
        public NewSaleReceiptWrapper Receipt { get; private set; }

        /// <summary>
        /// Assigned only in InitializeCollectionProperties. RecalcTotalValues reads its entries to
        /// build every total, including the item count.
        /// </summary>
        public ChangeTrackingCollection<NewSaleItemInfoRWWrapper> ItemList { get; private set; }

        /// <summary>
        /// Every tracked field follows this pattern: a getter and setter keyed by the field's name,
        /// a read-only Original that asks the base for the first value under the same key, and an
        /// IsChanged flag. All three use the same literal, so renaming a field means changing each
        /// string together.
        /// </summary>
        public string Tin
        {
            get { return GetValue<string>("Tin"); }
            set { SetValue(value, "Tin"); }
        }

        public string TinOriginal
        {
            get { return GetOriginalValue<string>("Tin"); }
        }

        public bool TinIsChanged
        {
            get { return GetIsChanged("Tin"); }
        }


        public string BranchId
        {
            get { return GetValue<string>("BranchId"); }
            set { SetValue(value, "BranchId"); }
        }

        public string BranchIdOriginal
        {
            get { return GetOriginalValue<string>("BranchId"); }
        }

        public bool BranchIdIsChanged
        {
            get { return GetIsChanged("BranchId"); }
        }


        /// <summary>
        /// A nullable decimal, so Validate can tell a missing invoice number (null) apart from a
        /// supplied one. Any decimal value, zero included, counts as present.
        /// </summary>
        public decimal? InvoiceNumber
        {
            get { return GetValue<decimal?>("InvoiceNumber"); }
            set { SetValue(value, "InvoiceNumber"); }
        }

        public decimal? InvoiceNumberOriginal
        {
            get { return GetOriginalValue<decimal?>("InvoiceNumber"); }
        }

        public bool InvoiceNumberIsChanged
        {
            get { return GetIsChanged("InvoiceNumber"); }
        }


        public decimal? OriginalInvoiceNumber
        {
            get { return GetValue<decimal?>("OriginalInvoiceNumber"); }
            set { SetValue(value, "OriginalInvoiceNumber"); }
        }

        public decimal? OriginalInvoiceNumberOriginal
        {
            get { return GetOriginalValue<decimal?>("OriginalInvoiceNumber"); }
        }

        public bool OriginalInvoiceNumberIsChanged
        {
            get { return GetIsChanged("OriginalInvoiceNumber"); }
        }


        public string CustomerTin
        {
            get { return GetValue<string>("CustomerTin"); }
            set { SetValue(value, "CustomerTin"); }
        }

        public string CustomerTinOriginal
        {
            get { return GetOriginalValue<string>("CustomerTin"); }
        }

        public bool CustomerTinIsChanged
        {
            get { return GetIsChanged("CustomerTin"); }
        }


        public string PurchaseCode
        {
            get { return GetValue<string>("PurchaseCode"); }
            set { SetValue(value, "PurchaseCode"); }
        }

        public string PurchaseCodeOriginal
        {
            get { return GetOriginalValue<string>("PurchaseCode"); }
        }

        public bool PurchaseCodeIsChanged
        {
            get { return GetIsChanged("PurchaseCode"); }
        }


        public string CustomerName
        {
            get { return GetValue<string>("CustomerName"); }
            set { SetValue(value, "CustomerName"); }
        }

        public string CustomerNameOriginal
        {
            get { return GetOriginalValue<string>("CustomerName"); }
        }

        public bool CustomerNameIsChanged
        {
            get { return GetIsChanged("CustomerName"); }
        }


        public TransactionTypeValueObject SalesType
        {
            get { return GetValue<TransactionTypeValueObject>("SalesType"); }
            set { SetValue(value, "SalesType"); }
        }

        public TransactionTypeValueObject SalesTypeOriginal
        {
            get { return GetOriginalValue<TransactionTypeValueObject>("SalesType"); }
        }

        public bool SalesTypeIsChanged
        {
            get { return GetIsChanged("SalesType"); }
        }


        public SalesReceiptTypeValueObject ReceiptType
        {
            get { return GetValue<SalesReceiptTypeValueObject>("ReceiptType"); }
            set { SetValue(value, "ReceiptType"); }
        }

        public SalesReceiptTypeValueObject ReceiptTypeOriginal
        {
            get { return GetOriginalValue<SalesReceiptTypeValueObject>("ReceiptType"); }
        }

        public bool ReceiptTypeIsChanged
        {
            get { return GetIsChanged("ReceiptType"); }
        }


        public PaymentMethodValueObject PaymentType
        {
            get { return GetValue<PaymentMethodValueObject>("PaymentType"); }
            set { SetValue(value, "PaymentType"); }
        }

        public PaymentMethodValueObject PaymentTypeOriginal
        {
            get { return GetOriginalValue<PaymentMethodValueObject>("PaymentType"); }
        }

        public bool PaymentTypeIsChanged
        {
            get { return GetIsChanged("PaymentType"); }
        }


        public TransactionProgressValueObject InvoiceStatus
        {
            get { return GetValue<TransactionProgressValueObject>("InvoiceStatus"); }
            set { SetValue(value, "InvoiceStatus"); }
        }

        public TransactionProgressValueObject InvoiceStatusOriginal
        {
            get { return GetOriginalValue<TransactionProgressValueObject>("InvoiceStatus"); }
        }

        public bool InvoiceStatusIsChanged
        {
            get { return GetIsChanged("InvoiceStatus"); }
        }


        public DateTime? ValidatedDate
        {
            get { return GetValue<DateTime?>("ValidatedDate"); }
            set { SetValue(value, "ValidatedDate"); }
        }

        public DateTime? ValidatedDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("ValidatedDate"); }
        }

        public bool ValidatedDateIsChanged
        {
            get { return GetIsChanged("ValidatedDate"); }
        }


        public DateTime? SaleDate
        {
            get { return GetValue<DateTime?>("SaleDate"); }
            set { SetValue(value, "SaleDate"); }
        }

        public DateTime? SaleDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("SaleDate"); }
        }

        public bool SaleDateIsChanged
        {
            get { return GetIsChanged("SaleDate"); }
        }


        public DateTime? StockReleasedDate
        {
            get { return GetValue<DateTime?>("StockReleasedDate"); }
            set { SetValue(value, "StockReleasedDate"); }
        }

        public DateTime? StockReleasedDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("StockReleasedDate"); }
        }

        public bool StockReleasedDateIsChanged
        {
            get { return GetIsChanged("StockReleasedDate"); }
        }


        /// <summary>
        /// The odd spelling of the key matches the property name and its companions, and all three
        /// must keep the same string for the lookups to agree.
        /// </summary>
        public DateTime? CancelReqeuestedDate
        {
            get { return GetValue<DateTime?>("CancelReqeuestedDate"); }
            set { SetValue(value, "CancelReqeuestedDate"); }
        }

        public DateTime? CancelReqeuestedDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("CancelReqeuestedDate"); }
        }

        public bool CancelReqeuestedDateIsChanged
        {
            get { return GetIsChanged("CancelReqeuestedDate"); }
        }


        public DateTime? CanceledDate
        {
            get { return GetValue<DateTime?>("CanceledDate"); }
            set { SetValue(value, "CanceledDate"); }
        }

        public DateTime? CanceledDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("CanceledDate"); }
        }

        public bool CanceledDateIsChanged
        {
            get { return GetIsChanged("CanceledDate"); }
        }


        public DateTime? RefundedDate
        {
            get { return GetValue<DateTime?>("RefundedDate"); }
            set { SetValue(value, "RefundedDate"); }
        }

        public DateTime? RefundedDateOriginal
        {
            get { return GetOriginalValue<DateTime?>("RefundedDate"); }
        }

        public bool RefundedDateIsChanged
        {
            get { return GetIsChanged("RefundedDate"); }
        }


        public RefundReasonCodeValueObject RefundedReason
        {
            get { return GetValue<RefundReasonCodeValueObject>("RefundedReason"); }
            set { SetValue(value, "RefundedReason"); }
        }

        public RefundReasonCodeValueObject RefundedReasonOriginal
        {
            get { return GetOriginalValue<RefundReasonCodeValueObject>("RefundedReason"); }
        }

        public bool RefundedReasonIsChanged
        {
            get { return GetIsChanged("RefundedReason"); }
        }


        /// <summary>
        /// Set by RecalcTotalValues to the number of entries in ItemList. It counts lines, not the
        /// quantities inside them.
        /// </summary>
        public uint? TotalItemCount
        {
            get { return GetValue<uint?>("TotalItemCount"); }
            set { SetValue(value, "TotalItemCount"); }
        }

        public uint? TotalItemCountOriginal
        {
            get { return GetOriginalValue<uint?>("TotalItemCount"); }
        }

        public bool TotalItemCountIsChanged
        {
            get { return GetIsChanged("TotalItemCount"); }
        }


        /// <summary>
        /// The four lettered taxable amounts, rates and tax amounts are filled by
        /// RecalcTotalValues. A manual value written here is replaced the next time totals are
        /// recalculated.
        /// </summary>
        public decimal? TaxableAmountA
        {
            get { return GetValue<decimal?>("TaxableAmountA"); }
            set { SetValue(value, "TaxableAmountA"); }
        }

        public decimal? TaxableAmountAOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxableAmountA"); }
        }

        public bool TaxableAmountAIsChanged
        {
            get { return GetIsChanged("TaxableAmountA"); }
        }


        public decimal? TaxableAmountB
        {
            get { return GetValue<decimal?>("TaxableAmountB"); }
            set { SetValue(value, "TaxableAmountB"); }
        }

        public decimal? TaxableAmountBOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxableAmountB"); }
        }

        public bool TaxableAmountBIsChanged
        {
            get { return GetIsChanged("TaxableAmountB"); }
        }


        public decimal? TaxableAmountC
        {
            get { return GetValue<decimal?>("TaxableAmountC"); }
            set { SetValue(value, "TaxableAmountC"); }
        }

        public decimal? TaxableAmountCOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxableAmountC"); }
        }

        public bool TaxableAmountCIsChanged
        {
            get { return GetIsChanged("TaxableAmountC"); }
        }


        public decimal? TaxableAmountD
        {
            get { return GetValue<decimal?>("TaxableAmountD"); }
            set { SetValue(value, "TaxableAmountD"); }
        }

        public decimal? TaxableAmountDOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxableAmountD"); }
        }

        public bool TaxableAmountDIsChanged
        {
            get { return GetIsChanged("TaxableAmountD"); }
        }


        public decimal? TaxRateA
        {
            get { return GetValue<decimal?>("TaxRateA"); }
            set { SetValue(value, "TaxRateA"); }
        }

        public decimal? TaxRateAOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxRateA"); }
        }

        public bool TaxRateAIsChanged
        {
            get { return GetIsChanged("TaxRateA"); }
        }


        public decimal? TaxRateB
        {
            get { return GetValue<decimal?>("TaxRateB"); }
            set { SetValue(value, "TaxRateB"); }
        }

        public decimal? TaxRateBOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxRateB"); }
        }

        public bool TaxRateBIsChanged
        {
            get { return GetIsChanged("TaxRateB"); }
        }


        public decimal? TaxRateC
        {
            get { return GetValue<decimal?>("TaxRateC"); }
            set { SetValue(value, "TaxRateC"); }
        }

        public decimal? TaxRateCOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxRateC"); }
        }

        public bool TaxRateCIsChanged
        {
            get { return GetIsChanged("TaxRateC"); }
        }


        public decimal? TaxRateD
        {
            get { return GetValue<decimal?>("TaxRateD"); }
            set { SetValue(value, "TaxRateD"); }
        }

        public decimal? TaxRateDOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxRateD"); }
        }

        public bool TaxRateDIsChanged
        {
            get { return GetIsChanged("TaxRateD"); }
        }


        public decimal? TaxAmtA
        {
            get { return GetValue<decimal?>("TaxAmtA"); }
            set { SetValue(value, "TaxAmtA"); }
        }

        public decimal? TaxAmtAOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxAmtA"); }
        }

        public bool TaxAmtAIsChanged
        {
            get { return GetIsChanged("TaxAmtA"); }
        }


        public decimal? TaxAmtB
        {
            get { return GetValue<decimal?>("TaxAmtB"); }
            set { SetValue(value, "TaxAmtB"); }
        }

        public decimal? TaxAmtBOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxAmtB"); }
        }

        public bool TaxAmtBIsChanged
        {
            get { return GetIsChanged("TaxAmtB"); }
        }


        public decimal? TaxAmtC
        {
            get { return GetValue<decimal?>("TaxAmtC"); }
            set { SetValue(value, "TaxAmtC"); }
        }

        public decimal? TaxAmtCOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxAmtC"); }
        }

        public bool TaxAmtCIsChanged
        {
            get { return GetIsChanged("TaxAmtC"); }
        }


        public decimal? TaxAmtD
        {
            get { return GetValue<decimal?>("TaxAmtD"); }
            set { SetValue(value, "TaxAmtD"); }
        }

        public decimal? TaxAmtDOriginal
        {
            get { return GetOriginalValue<decimal?>("TaxAmtD"); }
        }

        public bool TaxAmtDIsChanged
        {
            get { return GetIsChanged("TaxAmtD"); }
        }


        public decimal? TotalTaxableAmount
        {
            get { return GetValue<decimal?>("TotalTaxableAmount"); }
            set { SetValue(value, "TotalTaxableAmount"); }
        }

        public decimal? TotalTaxableAmountOriginal
        {
            get { return GetOriginalValue<decimal?>("TotalTaxableAmount"); }
        }

        public bool TotalTaxableAmountIsChanged
        {
            get { return GetIsChanged("TotalTaxableAmount"); }
        }


        public decimal? TotalTaxAmount
        {
            get { return GetValue<decimal?>("TotalTaxAmount"); }
            set { SetValue(value, "TotalTaxAmount"); }
        }

        public decimal? TotalTaxAmountOriginal
        {
            get { return GetOriginalValue<decimal?>("TotalTaxAmount"); }
        }

        public bool TotalTaxAmountIsChanged
        {
            get { return GetIsChanged("TotalTaxAmount"); }
        }


        /// <summary>
        /// A plain bool, unlike the nullable fields around it, so it always has a value and
        /// defaults to false in the model.
        /// </summary>
        public bool PurchaseAcceptYesNo
        {
            get { return GetValue<bool>("PurchaseAcceptYesNo"); }
            set { SetValue(value, "PurchaseAcceptYesNo"); }
        }

        public bool PurchaseAcceptYesNoOriginal
        {
            get { return GetOriginalValue<bool>("PurchaseAcceptYesNo"); }
        }

        public bool PurchaseAcceptYesNoIsChanged
        {
            get { return GetIsChanged("PurchaseAcceptYesNo"); }
        }


        public decimal? TotalAmount
        {
            get { return GetValue<decimal?>("TotalAmount"); }
            set { SetValue(value, "TotalAmount"); }
        }

        public decimal? TotalAmountOriginal
        {
            get { return GetOriginalValue<decimal?>("TotalAmount"); }
        }

        public bool TotalAmountIsChanged
        {
            get { return GetIsChanged("TotalAmount"); }
        }


        public string Remark
        {
            get { return GetValue<string>("Remark"); }
            set { SetValue(value, "Remark"); }
        }

        public string RemarkOriginal
        {
            get { return GetOriginalValue<string>("Remark"); }
        }

        public bool RemarkIsChanged
        {
            get { return GetIsChanged("Remark"); }
        }


        /// <summary>
        /// These four fields have only a getter and setter here, with no Original or IsChanged
        /// companion.
        /// </summary>
        public string RegistrantName
        {
            get { return GetValue<string>("RegistrantName"); }
            set { SetValue(value, "RegistrantName"); }
        }

        public string RegistrantId
        {
            get { return GetValue<string>("RegistrantId"); }
            set { SetValue(value, "RegistrantId"); }
        }

        public string ModifierName
        {
            get { return GetValue<string>("ModifierName"); }
            set { SetValue(value, "ModifierName"); }
        }

        public string ModifierId
        {
            get { return GetValue<string>("ModifierId"); }
            set { SetValue(value, "ModifierId"); }
        }

        /// <summary>
        /// Re-entry guard for RecalcTotalValues. It is per instance and starts false, so the first
        /// call always runs.
        /// </summary>
        bool recalcInProgress = false;
        /// <summary>
        /// Recomputes every derived total from ItemList and stores each one through its setter. For
        /// example, one category-B item with taxable amount 1000 and one category-A item with 200
        /// give TaxableAmountB 1000, TaxAmtB 1000 × 18 / 100 = 180, TaxAmtA 0, TotalTaxableAmount
        /// 1200 and TotalTaxAmount 180.
        /// </summary>
        internal void RecalcTotalValues()
        {
            // A call that arrives while a recalculation is already running returns at once. The
            // setters below run inside this method, so any handler they trigger that calls back
            // here cannot recurse.
            if (recalcInProgress)
                return;
            recalcInProgress = true;

            // The fixed percentage applied to category B. It is divided by 100 below, so 18 means
            // 18 percent.
            decimal vatRate = 18;

            // ItemList.Count is never negative, so the cast to uint keeps its value. An empty list
            // gives 0.
            TotalItemCount = (uint)(ItemList.Count);
            // Each category sum keeps only items whose TaxationType equals that category's value.
            // Items in any other category add to none of the four lettered sums.
            TaxableAmountA = ItemList.Where(i => i.TaxationType == TaxTypeRWValueObject.A).Sum(i => i.TaxableAmount);
            TaxableAmountB = ItemList.Where(i => i.TaxationType == TaxTypeRWValueObject.B).Sum(i => i.TaxableAmount);
            TaxableAmountC = ItemList.Where(i => i.TaxationType == TaxTypeRWValueObject.C).Sum(i => i.TaxableAmount);
            TaxableAmountD = ItemList.Where(i => i.TaxationType == TaxTypeRWValueObject.D).Sum(i => i.TaxableAmount);

            // The rates must be stored before the tax amounts are computed, because the lines
            // below read them back through the getters. Only category B gets a nonzero rate.
            TaxRateA = 0;
            TaxRateB = vatRate;
            TaxRateC = 0;
            TaxRateD = 0;

            // Amount = taxable × rate / 100, using the values just stored. For categories A, C and
            // D the rate of 0 makes the tax amount 0 whatever the taxable amount.
            TaxAmtA = TaxableAmountA * TaxRateA / 100;
            TaxAmtB = TaxableAmountB * TaxRateB / 100;
            TaxAmtC = TaxableAmountC * TaxRateC / 100;
            TaxAmtD = TaxableAmountD * TaxRateD / 100;

            // Summed over all items whatever their category, so it equals A + B + C + D only when
            // every item falls into one of those four categories.
            TotalTaxableAmount = ItemList.Sum(i => i.TaxableAmount);
            // Adds the four category tax amounts. With only the B rate nonzero, this equals
            // TaxAmtB whenever the other amounts are 0.
            TotalTaxAmount = TaxAmtA + TaxAmtB + TaxAmtC + TaxAmtD;
            // Taken from each item's own TotalAmount rather than worked out here from the taxable
            // and tax totals, so it follows whatever the item wrappers report.
            TotalAmount = ItemList.Sum(i => i.TotalAmount);

            // Cleared at the end so the next call from outside recalculates again.
            recalcInProgress = false;
        }
        /// <summary>
        /// An iterator: the checks run only as the results are enumerated. Each check is
        /// independent, so a model missing several fields yields one result per missing field, each
        /// tagged with its member name.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Null and empty strings are both treated as missing. Only a non-empty value goes on
            // to the length check.
            if (string.IsNullOrEmpty(Tin))
            {
                yield return new ValidationResult("Tin is required", new[] { "Tin" });
            }
            else if (Tin.Length != 9)
            {
                // Only the number of characters is compared, so any 9-character string passes,
                // whatever the characters are.
                yield return new ValidationResult("Please enter a valid TIN that is 9 digits long", new[] { "Tin" });
            }
            // Same two-step rule as Tin: missing first, then an exact length of 2 characters.
            if (string.IsNullOrEmpty(BranchId))
            {
                yield return new ValidationResult("BranchId is required", new[] { "BranchId" });
            }
            else if (BranchId.Length != 2)
            {
                yield return new ValidationResult("Please enter a valid BranchId that is 2 digits long", new[] { "BranchId" });
            }
            // The nullable numeric and date fields are required only in the sense of not being
            // null. Their values are not range-checked here.
            if (InvoiceNumber == null)
            {
                yield return new ValidationResult("InvoiceNumber is required", new[] { "InvoiceNumber" });
            }
            if (OriginalInvoiceNumber == null)
            {
                yield return new ValidationResult("OriginalInvoiceNumber is required", new[] { "OriginalInvoiceNumber" });
            }
            // The value-object fields are reference checks. Any non-null instance passes.
            if (SalesType == null)
            {
                yield return new ValidationResult("SalesType is required", new[] { "SalesType" });
            }
            if (ReceiptType == null)
            {
                yield return new ValidationResult("ReceiptType is required", new[] { "ReceiptType" });
            }
            if (InvoiceStatus == null)
            {
                yield return new ValidationResult("InvoiceStatus is required", new[] { "InvoiceStatus" });
            }
            // Both dates are checked only for presence. Nothing here compares ValidatedDate with
            // SaleDate or with the current time.
            if (ValidatedDate == null)
            {
                yield return new ValidationResult("ValidatedDate is required", new[] { "ValidatedDate" });
            }
            if (SaleDate == null)
            {
                yield return new ValidationResult("SaleDate is required", new[] { "SaleDate" });
            }
        }
    }
}
