/*
 * Bindable form state for one item's details, where every property setter stores its value and
 * raises PropertyChanged with its own name, even when the value is unchanged. Four lookup
 * selections (origin place, product type, packaging unit, quantity unit) copy the chosen
 * CodeInfo's Code into a matching code string and then call RefreshItemCode. RefreshItemCode
 * rebuilds ItemCode through ItemCodeBuilder from those four codes plus Increment. The tax
 * selection only copies its code and leaves ItemCode alone. The lookup lists are built once per
 * instance from static code tables, and each of them can be replaced through its public setter.
 */
using LordeRio.Infrastructure.Models.Data;
using LordeRio.Infrastructure.Services.ItemCodeBuilder;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace LordeRio.Models
{
    public class ItemDetailsModel : INotifyPropertyChanged
    {
        string _itemCode = string.Empty;

        /// <summary>
        /// Setting this does not rebuild ItemCode, so a new increment appears in ItemCode only
        /// after the next change to one of the four selections. The getter returns null until the
        /// first set, because _increment has no initializer.
        /// </summary>
        public string Increment
        {
            get { return _increment; }
            set
            {
                // Left-pads with '0' up to seven characters, so "42" becomes "0000042", while
                // "12345678" stays as it is. A null value throws here, because PadLeft is called
                // on it.
                _increment = value.PadLeft(7, '0');
                OnPropertyChanged("Increment");
            }
        }

        /// <summary>
        /// Holds the value that RefreshItemCode derives, and any value written here directly is
        /// overwritten by the next selection change.
        /// </summary>
        public string ItemCode
        {
            get { return _itemCode; }
            set
            {
                _itemCode = value;
                OnPropertyChanged("ItemCode");
            }
        }

        string _itemClassificationCode = string.Empty;

        public string ItemClassificationCode
        {
            get { return _itemClassificationCode; }
            set
            {
                _itemClassificationCode = value;
                OnPropertyChanged("ItemClassificationCode");
            }
        }

        string _itemTypeCode = string.Empty;

        public string ItemTypeCode
        {
            get { return _itemTypeCode; }
            set
            {
                _itemTypeCode = value;
                OnPropertyChanged("ItemTypeCode");
            }
        }

        string _itemName = string.Empty;

        public string ItemName
        {
            get { return _itemName; }
            set
            {
                _itemName = value;
                OnPropertyChanged("ItemName");
            }
        }

        string _itemStandartName = string.Empty;

        public string ItemStandartName
        {
            get { return _itemStandartName; }
            set
            {
                _itemStandartName = value;
                OnPropertyChanged("ItemStandartName");
            }
        }

        string _originPlaceCode = string.Empty;

        /// <summary>
        /// Writing this code directly, rather than through SelectedOriginPlace, does not refresh
        /// ItemCode. The same holds for ItemTypeCode, PackagingUnitCode and QuantityUnitCode.
        /// </summary>
        public string OriginPlaceCode
        {
            get { return _originPlaceCode; }
            set
            {
                _originPlaceCode = value;
                OnPropertyChanged("OriginPlaceCode");
            }
        }

        string _packagingUnitCode = string.Empty;

        public string PackagingUnitCode
        {
            get { return _packagingUnitCode; }
            set
            {
                _packagingUnitCode = value;
                OnPropertyChanged("PackagingUnitCode");
            }
        }

        string _quantityUnitCode = string.Empty;

        public string QuantityUnitCode
        {
            get { return _quantityUnitCode; }
            set
            {
                _quantityUnitCode = value;
                OnPropertyChanged("QuantityUnitCode");
            }
        }

        string _taxationTypeCode = string.Empty;

        public string TaxationTypeCode
        {
            get { return _taxationTypeCode; }
            set
            {
                _taxationTypeCode = value;
                OnPropertyChanged("TaxationTypeCode");
            }
        }

        string _batchNumber = string.Empty;

        public string BatchNumber
        {
            get { return _batchNumber; }
            set
            {
                _batchNumber = value;
                OnPropertyChanged("BatchNumber");
            }
        }

        string _barcode = string.Empty;

        public string Barcode
        {
            get { return _barcode; }
            set
            {
                _barcode = value;
                OnPropertyChanged("Barcode");
            }
        }

        /// <summary>
        /// Starts at 0, while the five group prices and SaftyQuantity start as null.
        /// </summary>
        decimal? _defaultUnitPrice = 0;

        public decimal? DefaultUnitPrice
        {
            get { return _defaultUnitPrice; }
            set
            {
                _defaultUnitPrice = value;
                OnPropertyChanged("DefaultUnitPrice");
            }
        }

        decimal? _group1UnitPrice;

        public decimal? Group1UnitPrice
        {
            get { return _group1UnitPrice; }
            set
            {
                _group1UnitPrice = value;
                OnPropertyChanged("Group1UnitPrice");
            }
        }

        decimal? _group2UnitPrice;

        public decimal? Group2UnitPrice
        {
            get { return _group2UnitPrice; }
            set
            {
                _group2UnitPrice = value;
                OnPropertyChanged("Group2UnitPrice");
            }
        }

        decimal? _group3UnitPrice;

        public decimal? Group3UnitPrice
        {
            get { return _group3UnitPrice; }
            set
            {
                _group3UnitPrice = value;
                OnPropertyChanged("Group3UnitPrice");
            }
        }

        decimal? _group4UnitPrice;

        public decimal? Group4UnitPrice
        {
            get { return _group4UnitPrice; }
            set
            {
                _group4UnitPrice = value;
                OnPropertyChanged("Group4UnitPrice");
            }
        }

        decimal? _group5UnitPrice;

        public decimal? Group5UnitPrice
        {
            get { return _group5UnitPrice; }
            set
            {
                _group5UnitPrice = value;
                OnPropertyChanged("Group5UnitPrice");
            }
        }

        string _additionalInfo = string.Empty;

        public string AdditionalInfo
        {
            get { return _additionalInfo; }
            set
            {
                _additionalInfo = value;
                OnPropertyChanged("AdditionalInfo");
            }
        }

        decimal? _saftyQuantity;

        public decimal? SaftyQuantity
        {
            get { return _saftyQuantity; }
            set 
            { 
                _saftyQuantity = value;
                OnPropertyChanged("SaftyQuantity");
            }
        }

        bool _usedYesNo;
        public bool UsedYesNo
        {
            get { return _usedYesNo; }
            set
            {
                _usedYesNo = value;
                OnPropertyChanged("UsedYesNo");
            }
        }

        bool _insuranceAppicableYesNo;
        public bool InsuranceAppicableYesNo
        {
            get { return _insuranceAppicableYesNo; }
            set
            {
                _insuranceAppicableYesNo = value;
                OnPropertyChanged("InsuranceAppicableYesNo");
            }
        }
        #region Nations
        /// <summary>
        /// Lists the Value of each entry in CountryCodes.Codes, in that collection's enumeration
        /// order, and is evaluated once when the instance is created.
        /// </summary>
        public IReadOnlyList<CodeInfo> Nations { get; set; }
            = CountryCodes.Codes.Select(kv => kv.Value).ToList();

        CodeInfo _originPlace;

        /// <summary>
        /// Events fire in a fixed order: SelectedOriginPlace first, then OriginPlaceCode from its
        /// setter, then ItemCode from RefreshItemCode. Setting null clears OriginPlaceCode to an
        /// empty string, so RefreshItemCode also empties ItemCode.
        /// </summary>
        public CodeInfo SelectedOriginPlace
        {
            get { return _originPlace; }
            set
            {
                _originPlace = value;
                OnPropertyChanged("SelectedOriginPlace");
                // The code must be copied before RefreshItemCode runs, because the refresh reads
                // OriginPlaceCode and not the selection object.
                OriginPlaceCode = _originPlace?.Code ?? string.Empty;
                RefreshItemCode();
            }
        }

        #endregion
        #region ProductTypes

        public IReadOnlyList<CodeInfo> ProductTypes { get; set; }
            = ProductTypeCodes.Codes.Select(kv => kv.Value).ToList();

        CodeInfo _selectedProductType;

        /// <summary>
        /// Works the same way as SelectedOriginPlace, feeding ItemTypeCode before the refresh; a
        /// null selection leaves ItemCode empty.
        /// </summary>
        public CodeInfo SelectedProductType
        {
            get { return _selectedProductType; }
            set
            {
                _selectedProductType = value;
                OnPropertyChanged("SelectedProductType");
                ItemTypeCode = _selectedProductType?.Code ?? string.Empty;
                RefreshItemCode();
            }
        }
        #endregion ProductTypes
        #region PackagingUnits

        public IReadOnlyList<CodeInfo> PackagingUnits { get; set; }
            = PackagingUnitCodes.Codes.Select(kv => kv.Value).ToList();

        CodeInfo _selectedPackagingUnit;

        /// <summary>
        /// Feeds PackagingUnitCode and then rebuilds ItemCode, following the same order of events
        /// as the other code-building selections.
        /// </summary>
        public CodeInfo SelectedPackagingUnit
        {
            get { return _selectedPackagingUnit; }
            set
            {
                _selectedPackagingUnit = value;
                OnPropertyChanged("SelectedPackagingUnit");
                PackagingUnitCode = _selectedPackagingUnit?.Code ?? string.Empty;
                RefreshItemCode();
            }
        }
        #endregion PackagingUnits
        #region UnitOfQuantity

        public IReadOnlyList<CodeInfo> QuantityUnitCodes { get; set; }
            = UnitOfQuantityCodes.Codes.Select(kv => kv.Value).ToList();

        CodeInfo _selectedUnitOfQuantityCode;

        /// <summary>
        /// Feeds QuantityUnitCode, which is the last of the four codes that RefreshItemCode needs
        /// before it produces a non-empty ItemCode.
        /// </summary>
        public CodeInfo SelectedUnitOfQuantityCode
        {
            get { return _selectedUnitOfQuantityCode; }
            set
            {
                _selectedUnitOfQuantityCode = value;
                OnPropertyChanged("SelectedUnitOfQuantityCode");
                QuantityUnitCode = _selectedUnitOfQuantityCode?.Code ?? string.Empty;
                RefreshItemCode();
            }
        }
        #endregion UnitOfQuantity
        #region TaxType

        public IReadOnlyList<CodeInfo> TaxTypes { get; set; }
            = TaxTypeCodes.Codes.Select(kv => kv.Value).ToList();

        CodeInfo _selectedTaxType;

        /// <summary>
        /// Only TaxationTypeCode is updated here, because the tax code is not one of the inputs
        /// that RefreshItemCode passes to the builder.
        /// </summary>
        public CodeInfo SelectedTaxType
        {
            get { return _selectedTaxType; }
            set
            {
                _selectedTaxType = value;
                OnPropertyChanged("SelectedTaxType");
                TaxationTypeCode = _selectedTaxType?.Code ?? string.Empty;
            }
        }
        #endregion TaxType

        /// <summary>
        /// Backs Increment and is declared here, away from its property.
        /// </summary>
        string _increment;


        /// <summary>
        /// Builds ItemCode only when all four codes are non-empty, and otherwise resets it to an
        /// empty string. For example, choosing an origin place while the product type is still
        /// unset yields "", and the code appears once the fourth selection is made, in any order.
        /// </summary>
        void RefreshItemCode()
        {
            if (string.IsNullOrEmpty(OriginPlaceCode))
            {
                ItemCode = string.Empty;
                return;
            }

            if (string.IsNullOrEmpty(ItemTypeCode))
            {
                ItemCode = string.Empty;
                return;
            }

            if (string.IsNullOrEmpty(PackagingUnitCode))
            {
                ItemCode = string.Empty;
                return;
            }

            if (string.IsNullOrEmpty(QuantityUnitCode))
            {
                ItemCode = string.Empty;
                return;
            }

            // Creates a new builder on every call and passes the current Increment, which is null
            // if Increment was never set.
            ItemCode = new ItemCodeBuilder()
                .CreateItemCode(OriginPlaceCode, ItemTypeCode, 
                    PackagingUnitCode, QuantityUnitCode, Increment);
        }
        #region INotifyPropertyChanged
        /// <summary>
        /// Has no subscribers until a binding or caller attaches to it, and the null-conditional
        /// invoke below then does nothing.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Public, so that outside code can raise change notifications too. The default empty name
        /// follows the INotifyPropertyChanged convention that all properties have changed.
        /// </summary>
        public void OnPropertyChanged(string prop = "")
            => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        #endregion
    }
}
