/*
 * Lets a dialog edit one ProductV2 line, where quantity is text and unit price may be absent, on a
 * clone that is committed only on confirm. The caller's product stays in SelectedProduct while the
 * UI edits TempProduct. With the two-argument constructor, a change to quantity, unit price or a
 * rate recalculates gross, VAT, excise, turnover and net on the clone. ConfirmCommand copies the
 * clone into the original and CancelCommand discards it. Both then unhook the handler and set
 * DialogResult on the window passed as the command parameter.
 */
using System;
using System.ComponentModel;
using System.Windows;



namespace InvoiceKazakhstan.Models.ViewModels
{
    class InvoiceProductV2DetailsViewModel: INotifyPropertyChanged
    {
        #region Private fields

        //!Remark: Все поля класса должны быть private
        private ProductV2 selectedProduct;
        /// <summary>
        /// Clone that receives every edit and recalculated amount; it is written into
        /// selectedProduct only by ConfirmCommand.
        /// </summary>
        private ProductV2 tempProduct;
        private RelayCommand confirmCommand;
        private RelayCommand cancelCommand;

        #endregion Private fields


        #region Public properties

        //!Remark: Все внешние свойства доступа к полям класса должны быть public
        //!Remark: Для того, чтобы работало связывание данных UI с полями данных, все такие свойства должны быть у INotifyPropertyChanged
        //!Remark: INotifyPropertyChanged вызывается при изменении внешнего свойства public, но не вызывается при изменении внутреннего поля private
        public ProductV2 SelectedProduct
        {
            get => selectedProduct; set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these input names trigger recalculation; the amount fields RecalcAmounts
            // assigns are not listed, so its own writes do not loop back here.
            if (e.PropertyName == "quantity" || e.PropertyName == "unitPrice" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcAmounts();
            }
        }

        private void RecalcAmounts()
        {
            // A null or empty quantity skips the whole recalculation. A missing unit price does
            // the same at the inner check.
            if (!string.IsNullOrEmpty(TempProduct.quantity))
            {
                // The quantity is read in the current culture; text that is not a number, such as
                // "abc", also keeps the previous values.
                if (TempProduct.unitPrice.HasValue && double.TryParse(TempProduct.quantity, out double quantity))
                {
                    // Unit price 50, quantity "3", VAT 12, excise 0: gross 150, VAT 150*12/112 =
                    // 16.07, turnover 133.93, excise 0, net 133.93.
                    TempProduct.priceWithTax = (double)TempProduct.unitPrice.Value * quantity;
                    // VAT is taken out of the tax-inclusive gross rather than added on top; a VAT
                    // rate of 0 gives 0.
                    TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100.0 + TempProduct.ndsRate), 2);
                    // Excise is extracted from gross minus VAT, so it uses the rounded VAT figure.
                    TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100.0 + TempProduct.exciseRate), 2);
                    // Turnover is gross minus VAT only, before excise. Example: gross 112, VAT 12,
                    // excise rate 10 gives turnover 100, excise 9.09 and net 90.91, so turnover
                    // and net differ whenever excise is non-zero.
                    TempProduct.turnoverSize = (TempProduct.priceWithTax - TempProduct.ndsAmount);
                    // Net subtracts the already rounded taxes, so it absorbs their rounding.
                    TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
                }
            }
        }

        public ProductV2 TempProduct
        {
            get => tempProduct; set
            {
                tempProduct = value;
                OnPropertyChanged("TempProduct");
            }
        }

        private bool isNotEditable = true;
        public bool IsNotEditable
        {
            get { return isNotEditable; }
            set
            {
                isNotEditable = value;
                OnPropertyChanged("IsNotEditable");
            }
        }



        #endregion Public properties


        #region Constructors

        public InvoiceProductV2DetailsViewModel()
        {
            SelectedProduct = new ProductV2();
            // The clone here has no handler attached, so editing it never recalculates amounts.
            TempProduct = SelectedProduct.Clone();
            
        }


        public InvoiceProductV2DetailsViewModel(ProductV2 product, bool IsEditable)
        {
            IsNotEditable = !IsEditable;
            SelectedProduct = product;
            TempProduct = product.Clone();
            // Only the clone is subscribed; the caller's product raises no events into this view
            // model.
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

        #endregion Constructors

        public event PropertyChangedEventHandler PropertyChanged;


        #region Methods

        //!Remark: Сработка PropertyChanged происходит только при изменении public свойства
        public void OnPropertyChanged(string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }


        #endregion Methods

        #region Commands

        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                    (confirmCommand = new RelayCommand((obj) =>
                    {
                        // Runs only if the parameter's class has Window as its direct base;
                        // otherwise nothing is copied and the dialog stays open.
                        if (obj != null && obj.GetType().BaseType == typeof(Window))
                        {
                            // The caller's object receives the edited values before DialogResult
                            // closes the window.
                            SelectedProduct.CopyValues(TempProduct);
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            ((Window)obj).DialogResult = true;
                        }
                    }, null));
            }
        }

        // команда для отмены
        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                    (cancelCommand = new RelayCommand((obj) =>
                    {
                        if (obj != null && obj.GetType().BaseType == typeof(Window))
                        {
                            // No copy is made, so the caller's product keeps its original values;
                            // the handler is still detached.
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            ((Window)obj).DialogResult = false;
                        }
                    }, null));
            }
        }

        #endregion Commands
    }
}
