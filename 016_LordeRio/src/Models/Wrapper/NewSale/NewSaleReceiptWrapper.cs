/*
 * Wraps a NewSaleReceipt for editing. It carries the receipt's customer TIN and mobile number,
 * report number, trade name, address, top and bottom messages, and a yes/no flag. Each value is
 * read and written through the base ModelWrapper and has Original and IsChanged accessors.
 * Validate requires only ReportNumber; every other field may be left empty.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.NewSale;

namespace LordeRio.Models.Wrapper.NewSale
{
    public class NewSaleReceiptWrapper : ModelWrapper<NewSaleReceipt>
    {
        public NewSaleReceiptWrapper(NewSaleReceipt model) : base(model)
        {
        }

        public string CustomerTin
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string CustomerTinOriginal => GetOriginalValue<string>();
        public bool CustomerTinIsChanged => GetIsChanged(nameof(CustomerTin));

        public string CustomerMobileNumber
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string CustomerMobileNumberOriginal => GetOriginalValue<string>();
        public bool CustomerMobileNumberIsChanged => GetIsChanged(nameof(CustomerMobileNumber));

        /// <summary>
        /// Nullable, so an unset report number can be told apart from any real number, and Validate
        /// relies on this.
        /// </summary>
        public decimal? ReportNumber
        {
            get => GetValue<decimal?>();
            set => SetValue(value);
        }

        public decimal? ReportNumberOriginal => GetOriginalValue<decimal?>();
        public bool ReportNumberIsChanged => GetIsChanged(nameof(ReportNumber));

        public string TradeName
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string TradeNameOriginal => GetOriginalValue<string>();
        public bool TradeNameIsChanged => GetIsChanged(nameof(TradeName));

        public string Address
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string AddressOriginal => GetOriginalValue<string>();
        public bool AddressIsChanged => GetIsChanged(nameof(Address));

        public string TopMessage
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string TopMessageOriginal => GetOriginalValue<string>();
        public bool TopMessageIsChanged => GetIsChanged(nameof(TopMessage));

        public string BottomMessage
        {
            get => GetValue<string>();
            set => SetValue(value);
        }

        public string BottomMessageOriginal => GetOriginalValue<string>();
        public bool BottomMessageIsChanged => GetIsChanged(nameof(BottomMessage));

        /// <summary>
        /// A plain bool, so it always holds true or false, and Validate has no missing state to
        /// check for it.
        /// </summary>
        public bool BuyersReceiveItemYesNo
        {
            get => GetValue<bool>();
            set => SetValue(value);
        }

        public bool BuyersReceiveItemYesNoOriginal => GetOriginalValue<bool>();
        public bool BuyersReceiveItemYesNoIsChanged => GetIsChanged(nameof(BuyersReceiveItemYesNo));


        /// <summary>
        /// Yields at most one result, for a missing ReportNumber. An empty customer TIN or mobile
        /// number passes, and no string is checked for length or format.
        /// </summary>
        public override IEnumerable<ValidationResult> Validate( ValidationContext validationContext )
        {
            if(!ReportNumber.HasValue) {
                yield return new ValidationResult("ReportNumber is required", new []{nameof(ReportNumber)});
            }
        }
    }
}
