/*
 * Wraps a purchase model for editing, exposing each model field as a property that reads and
 * writes through the base class's GetValue and SetValue, plus Original and IsChanged companions
 * that query the base by the property's nameof name. The model's item list is wrapped as a
 * change-tracking collection of item wrappers when the base initializes collection properties.
 * RecalcTotalValues rebuilds the item count, per-tax-type amounts, rates, tax amounts and totals
 * from that collection. Validate yields one ValidationResult per failed rule on the header fields,
 * keyed to the member name so a bound view can flag it.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using LordeRio.Infrastructure.Models.ValueObjects;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.NewPurchase;

#endregion

namespace LordeRio.ViewModels.Wrapper.NewPurchase
{
    public class NewPurchaseRWWrapper : ModelWrapper<Models.WrapModel.NewPurchase.NewPurchase>
    {
        /// <summary>
        /// Re-entrancy flag for RecalcTotalValues: while it is true, a nested call returns at once
        /// without recomputing anything.
        /// </summary>
        private bool recalcInProgress;

        public NewPurchaseRWWrapper(Models.WrapModel.NewPurchase.NewPurchase model) : base(model)
        {
        }

        /// <summary>
        /// Runs when the base initializes collections, and is the only place ItemList is assigned,
        /// since its setter is private. A null model list throws ArgumentException with parameter
        /// name "ItemList" rather than leaving ItemList null for later code to trip over.
        /// </summary>
        protected override void InitializeCollectionProperties(Models.WrapModel.NewPurchase.NewPurchase model)
        {
            if (model.ItemList == null) throw new ArgumentException("ItemList cant be null", nameof(model.ItemList));

            // Each model item gets its own NewPurchaseItemInfoRWWrapper, so the wrapper collection
            // holds as many entries as the model list, in the same order.
            ItemList = new ChangeTrackingCollection<NewPurchaseItemInfoRWWrapper>(model.ItemList
                .Select(e => new NewPurchaseItemInfoRWWrapper(e)));
            // Hands both the wrapper collection and the model's list to the base, pairing them so
            // the base can tie the wrapped items to the model's list.
            RegisterCollection(ItemList, model.ItemList);
        }

        /// <summary>
        /// The purchase has no nested complex objects to wrap, so this override is left empty.
        /// </summary>
        protected override void InitializeComplexProperties(Models.WrapModel.NewPurchase.NewPurchase model)
        {
        }

        #region Model Properties

        /// <summary>
        /// Validate requires this to be present and exactly 9 characters long.
        /// </summary>
        public string Tin
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        /// <summary>
        /// Same trio pattern as every field below: the value, its Original value from the base, and
        /// whether it changed. All three use the same property name, so renaming one needs the
        /// nameof to follow.
        /// </summary>
        public string TinOriginal => GetOriginalValue<string>(nameof(Tin));

        public bool TinIsChanged => GetIsChanged(nameof(Tin));

        /// <summary>
        /// Validate requires this to be present and exactly 2 characters long.
        /// </summary>
        public string BranchId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string BranchIdOriginal => GetOriginalValue<string>(nameof(BranchId));

        public bool BranchIdIsChanged => GetIsChanged(nameof(BranchId));

        /// <summary>
        /// Required by Validate; null yields an error.
        /// </summary>
        public long? InvoiceNumber
        {
            get => GetValue<long?>();
            set => SetValue(value);
        }

        public long? InvoiceNumberOriginal => GetOriginalValue<long?>(nameof(InvoiceNumber));

        public bool InvoiceNumberIsChanged => GetIsChanged(nameof(InvoiceNumber));


        /// <summary>
        /// Also required by Validate, separately from InvoiceNumber.
        /// </summary>
        public long? OriginalInvoiceNumber
        {
            get => GetValue<long?>();
            set => SetValue(value);
        }

        public long? OriginalInvoiceNumberOriginal => GetOriginalValue<long?>(nameof(OriginalInvoiceNumber));

        public bool OriginalInvoiceNumberIsChanged => GetIsChanged(nameof(OriginalInvoiceNumber));


        public string SupplierTin
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string SupplierTinOriginal => GetOriginalValue<string>(nameof(SupplierTin));

        public bool SupplierTinIsChanged => GetIsChanged(nameof(SupplierTin));


        public string SupplierBranchId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string SupplierBranchIdOriginal => GetOriginalValue<string>(nameof(SupplierBranchId));

        public bool SupplierBranchIdIsChanged => GetIsChanged(nameof(SupplierBranchId));


        public string SupplierName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string SupplierNameOriginal => GetOriginalValue<string>(nameof(SupplierName));

        public bool SupplierNameIsChanged => GetIsChanged(nameof(SupplierName));


        public long? SupplierInvoiceNumber
        {
            get => GetValue<long?>();
            set => SetValue(value);
        }

        public long? SupplierInvoiceNumberOriginal => GetOriginalValue<long?>(nameof(SupplierInvoiceNumber));

        public bool SupplierInvoiceNumberIsChanged => GetIsChanged(nameof(SupplierInvoiceNumber));


        /// <summary>
        /// Required by Validate, as are PurchaseType, ReceiptType, PaymentType and PurchaseStatus
        /// below.
        /// </summary>
        public RegistrationTypeValueObject RegistrationType
        {
            get => GetValue<RegistrationTypeValueObject>();
            set => SetValue(value);
        }

        public RegistrationTypeValueObject RegistrationTypeOriginal =>
            GetOriginalValue<RegistrationTypeValueObject>(nameof(RegistrationType));

        public bool RegistrationTypeIsChanged => GetIsChanged(nameof(RegistrationType));


        public TransactionTypeValueObject PurchaseType
        {
            get => GetValue<TransactionTypeValueObject>();
            set => SetValue(value);
        }

        public TransactionTypeValueObject PurchaseTypeOriginal =>
            GetOriginalValue<TransactionTypeValueObject>(nameof(PurchaseType));

        public bool PurchaseTypeIsChanged => GetIsChanged(nameof(PurchaseType));


        public PurchaseReceiptTypeValueObject ReceiptType
        {
            get => GetValue<PurchaseReceiptTypeValueObject>();
            set => SetValue(value);
        }

        public PurchaseReceiptTypeValueObject ReceiptTypeOriginal =>
            GetOriginalValue<PurchaseReceiptTypeValueObject>(nameof(ReceiptType));

        public bool ReceiptTypeIsChanged => GetIsChanged(nameof(ReceiptType));


        public PaymentMethodValueObject PaymentType
        {
            get => GetValue<PaymentMethodValueObject>();
            set => SetValue(value);
        }

        public PaymentMethodValueObject PaymentTypeOriginal =>
            GetOriginalValue<PaymentMethodValueObject>(nameof(PaymentType));

        public bool PaymentTypeIsChanged => GetIsChanged(nameof(PaymentType));


        public TransactionProgressValueObject PurchaseStatus
        {
            get => GetValue<TransactionProgressValueObject>();
            set => SetValue(value);
        }

        public TransactionProgressValueObject PurchaseStatusOriginal =>
            GetOriginalValue<TransactionProgressValueObject>(nameof(PurchaseStatus));

        public bool PurchaseStatusIsChanged => GetIsChanged(nameof(PurchaseStatus));


        public DateTime? ValidatedDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? ValidatedDateOriginal => GetOriginalValue<DateTime?>(nameof(ValidatedDate));

        public bool ValidatedDateIsChanged => GetIsChanged(nameof(ValidatedDate));


        /// <summary>
        /// PurchaseDate is the only date Validate requires; the other dates may stay null.
        /// </summary>
        public DateTime? PurchaseDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? PurchaseDateOriginal => GetOriginalValue<DateTime?>(nameof(PurchaseDate));

        public bool PurchaseDateIsChanged => GetIsChanged(nameof(PurchaseDate));


        public DateTime? WarehousingDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? WarehousingDateOriginal => GetOriginalValue<DateTime?>(nameof(WarehousingDate));

        public bool WarehousingDateIsChanged => GetIsChanged(nameof(WarehousingDate));


        public DateTime? CancelReqeuestedDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? CancelReqeuestedDateOriginal => GetOriginalValue<DateTime?>(nameof(CancelReqeuestedDate));

        public bool CancelReqeuestedDateIsChanged => GetIsChanged(nameof(CancelReqeuestedDate));


        public DateTime? CanceledDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? CanceledDateOriginal => GetOriginalValue<DateTime?>(nameof(CanceledDate));

        public bool CanceledDateIsChanged => GetIsChanged(nameof(CanceledDate));


        public DateTime? RefundedDate
        {
            get => GetValue<DateTime?>();
            set => SetValue(value);
        }

        public DateTime? RefundedDateOriginal => GetOriginalValue<DateTime?>(nameof(RefundedDate));

        public bool RefundedDateIsChanged => GetIsChanged(nameof(RefundedDate));


        /// <summary>
        /// Overwritten by RecalcTotalValues with the current number of entries in ItemList.
        /// </summary>
        public uint? TotalItemCount
        {
            get => GetValue<uint?>();
            set => SetValue(value);
        }

        public uint? TotalItemCountOriginal => GetOriginalValue<uint?>(nameof(TotalItemCount));

        public bool TotalItemCountIsChanged => GetIsChanged(nameof(TotalItemCount));


        /// <summary>
        /// TaxableAmountA to D are each the sum of TaxableAmount over items whose TaxationType is
        /// that letter, recomputed by RecalcTotalValues.
        /// </summary>
        public decimal? TaxableAmountA
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountAOriginal => GetOriginalValue<decimal?>(nameof(TaxableAmountA));

        public bool TaxableAmountAIsChanged => GetIsChanged(nameof(TaxableAmountA));

        public decimal? TaxableAmountB
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountBOriginal => GetOriginalValue<decimal?>(nameof(TaxableAmountB));

        public bool TaxableAmountBIsChanged => GetIsChanged(nameof(TaxableAmountB));

        public decimal? TaxableAmountC
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountCOriginal => GetOriginalValue<decimal?>(nameof(TaxableAmountC));

        public bool TaxableAmountCIsChanged => GetIsChanged(nameof(TaxableAmountC));

        public decimal? TaxableAmountD
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxableAmountDOriginal => GetOriginalValue<decimal?>(nameof(TaxableAmountD));

        public bool TaxableAmountDIsChanged => GetIsChanged(nameof(TaxableAmountD));

        /// <summary>
        /// RecalcTotalValues overwrites all four rates on every pass, so a value set here by hand
        /// lasts only until the next recalculation.
        /// </summary>
        public decimal? TaxRateA
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxRateAOriginal => GetOriginalValue<decimal?>(nameof(TaxRateA));

        public bool TaxRateAIsChanged => GetIsChanged(nameof(TaxRateA));

        public decimal? TaxRateB
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxRateBOriginal => GetOriginalValue<decimal?>(nameof(TaxRateB));

        public bool TaxRateBIsChanged => GetIsChanged(nameof(TaxRateB));

        public decimal? TaxRateC
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxRateCOriginal => GetOriginalValue<decimal?>(nameof(TaxRateC));

        public bool TaxRateCIsChanged => GetIsChanged(nameof(TaxRateC));

        public decimal? TaxRateD
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxRateDOriginal => GetOriginalValue<decimal?>(nameof(TaxRateD));

        public bool TaxRateDIsChanged => GetIsChanged(nameof(TaxRateD));

        /// <summary>
        /// Each tax amount is its bucket's taxable amount times its rate divided by 100, written by
        /// RecalcTotalValues.
        /// </summary>
        public decimal? TaxAmtA
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmtAOriginal => GetOriginalValue<decimal?>(nameof(TaxAmtA));

        public bool TaxAmtAIsChanged => GetIsChanged(nameof(TaxAmtA));

        public decimal? TaxAmtB
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmtBOriginal => GetOriginalValue<decimal?>(nameof(TaxAmtB));

        public bool TaxAmtBIsChanged => GetIsChanged(nameof(TaxAmtB));

        public decimal? TaxAmtC
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmtCOriginal => GetOriginalValue<decimal?>(nameof(TaxAmtC));

        public bool TaxAmtCIsChanged => GetIsChanged(nameof(TaxAmtC));

        public decimal? TaxAmtD
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TaxAmtDOriginal => GetOriginalValue<decimal?>(nameof(TaxAmtD));

        public bool TaxAmtDIsChanged => GetIsChanged(nameof(TaxAmtD));

        /// <summary>
        /// Summed over every item rather than from the four buckets, so it differs from A+B+C+D if
        /// an item's TaxationType matches none of the four letters.
        /// </summary>
        public decimal? TotalTaxableAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TotalTaxableAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalTaxableAmount));

        public bool TotalTaxableAmountIsChanged => GetIsChanged(nameof(TotalTaxableAmount));


        /// <summary>
        /// The sum of TaxAmtA to TaxAmtD.
        /// </summary>
        public decimal? TotalTaxAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TotalTaxAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalTaxAmount));

        public bool TotalTaxAmountIsChanged => GetIsChanged(nameof(TotalTaxAmount));


        /// <summary>
        /// Taken from the items' own TotalAmount values, not computed as TotalTaxableAmount plus
        /// TotalTaxAmount.
        /// </summary>
        public decimal? TotalAmount
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? TotalAmountOriginal => GetOriginalValue<decimal?>(nameof(TotalAmount));

        public bool TotalAmountIsChanged => GetIsChanged(nameof(TotalAmount));


        public string Remark
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string RemarkOriginal => GetOriginalValue<string>(nameof(Remark));

        public bool RemarkIsChanged => GetIsChanged(nameof(Remark));


        /// <summary>
        /// The registrant and modifier fields have no Original or IsChanged companions, unlike the
        /// fields above.
        /// </summary>
        public string RegistrantName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }


        public string RegistrantId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }


        public string ModifierName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }


        public string ModifierId
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        #endregion Model properties

        #region Methods
        /// <summary>
        /// Rebuilds every derived total from ItemList in one pass. Example: items A 100, B 200 and
        /// B 50 give TaxableAmountA 100 and TaxableAmountB 250. TaxAmtB is then 250 × 18 / 100 = 45
        /// and TaxAmtA is 0. TotalTaxAmount is 45 and TotalTaxableAmount is 350. An empty list
        /// gives a count of 0, and because Sum returns 0 over no elements, the bucket amounts are
        /// 0, not null.
        /// </summary>
        internal void RecalcTotalValues()
        {
            // Rate in percent applied to bucket B; the other buckets get 0 below.
            const decimal vatRate = 18;
            //recalculation in progress boolean is used to prevent endless loop
            if (recalcInProgress)
                return;

            // Set before any property is assigned, so a call re-entering during these assignments
            // hits the early return instead of recursing.
            recalcInProgress = true;

            //Count
            TotalItemCount = (uint)ItemList.Count;

            //Taxed Amounts
            TaxableAmountA = ItemList
                .Where(i => i.TaxationType == TaxTypeRWValueObject.A)
                .Sum(i => i.TaxableAmount);

            TaxableAmountB = ItemList
                .Where(i => i.TaxationType == TaxTypeRWValueObject.B)
                .Sum(i => i.TaxableAmount);

            TaxableAmountC = ItemList
                .Where(i => i.TaxationType == TaxTypeRWValueObject.C)
                .Sum(i => i.TaxableAmount);

            TaxableAmountD = ItemList
                .Where(i => i.TaxationType == TaxTypeRWValueObject.D)
                .Sum(i => i.TaxableAmount);

            // The rates are assigned before the tax amounts because each tax amount line reads its
            // rate back through the property getter.
            TaxRateA = 0;
            TaxRateB = vatRate;
            TaxRateC = 0;
            TaxRateD = 0;
            // Division by 100 turns the percentage rate into a fraction, e.g. 250 × 18 / 100 = 45.
            TaxAmtA = (TaxableAmountA * TaxRateA) / 100;
            TaxAmtB = (TaxableAmountB * TaxRateB) / 100;
            TaxAmtC = (TaxableAmountC * TaxRateC) / 100;
            TaxAmtD = (TaxableAmountD * TaxRateD) / 100;

            //Taxable Amount
            TotalTaxableAmount = ItemList.Sum(i => i.TaxableAmount);

            //Tax Amount
            TotalTaxAmount = TaxAmtA + TaxAmtB + TaxAmtC + TaxAmtD;


            //Totals
            TotalAmount = ItemList.Sum(i => i.TotalAmount);

            // Cleared only on reaching the end, so later calls recompute again.
            recalcInProgress = false;
        }

        /// <summary>
        /// Wrapper items live here. The model's own list is registered alongside it in
        /// InitializeCollectionProperties.
        /// </summary>
        public ChangeTrackingCollection<NewPurchaseItemInfoRWWrapper> ItemList { get; private set; }

        /// <summary>
        /// Runs lazily as an iterator, so rules are checked only as the caller enumerates, and
        /// several results can come back at once. Each result names the single member it concerns.
        /// Only the header fields listed here are checked; the items in ItemList are not examined.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Null and empty are treated alike as missing. The length rule runs only when a value
            // is present, so an empty Tin yields one error, not two.
            if (String.IsNullOrEmpty(Tin))
            {
                yield return new ValidationResult("Tin is required", new[] { nameof(Tin) });
            }
            else
            {
                // Only the length is tested here: any 9-character string passes this rule.
                if (Tin.Length != 9)
                    yield return new ValidationResult("Please enter a valid TIN that is 9 digits long",
                        new[] { nameof(Tin) });
            }

            // Same two-step rule as Tin: missing values get the "required" message, and present
            // ones must be exactly 2 characters long.
            if (String.IsNullOrEmpty(BranchId))
            {
                yield return new ValidationResult("BranchId is required", new[] { nameof(BranchId) });
            }
            else
            {
                if (BranchId.Length != 2)
                    yield return new ValidationResult("Please enter a valid BranchId that is 2 digits long",
                        new[] { nameof(BranchId) });
            }

            // Nullable numbers and value objects are required only to be non-null; their values
            // are not range-checked.
            if (InvoiceNumber == null)
                yield return new ValidationResult("InvoiceNumber is required", new[] { nameof(InvoiceNumber) });

            if (OriginalInvoiceNumber == null)
                yield return new ValidationResult("OriginalInvoiceNumber is required",
                    new[] { nameof(OriginalInvoiceNumber) });

            if (RegistrationType == null)
                yield return new ValidationResult("RegistrationType is required", new[] { nameof(RegistrationType) });

            if (PurchaseType == null)
                yield return new ValidationResult("PurchaseType is required", new[] { nameof(PurchaseType) });

            if (ReceiptType == null) yield return new ValidationResult("ReceiptType is required", new[] { nameof(ReceiptType) });

            if (PaymentType == null) yield return new ValidationResult("PaymentType is required", new[] { nameof(PaymentType) });

            if (PurchaseStatus == null) yield return new ValidationResult("PurchaseStatus is required", new[] { nameof(PurchaseStatus) });

            // ValidatedDate, WarehousingDate and the cancel and refund dates are not checked.
            if (PurchaseDate == null)
                yield return new ValidationResult("PurchaseDate is required", new[] { nameof(PurchaseDate) });

        }

        #endregion
    }
}
