/*
 * Lets a dialog edit one product line without changing it until the user confirms. SelectedProduct
 * keeps the caller's object, and TempProduct is a clone that the UI edits. With the two-argument
 * constructor, edits to quantity, price or rates on the clone recalculate its amounts.
 * ConfirmCommand copies the clone back into the original and CancelCommand drops it; both detach
 * the recalculation handler and set the window's DialogResult.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class InvoiceProductDetailsViewModel: INotifyPropertyChanged
    {
        #region Private fields

        //!Remark: Все поля класса должны быть private
        private WhProduct selectedProduct;
        /// <summary>
        /// Working copy bound to the UI: all edits and recalculations land here, and
        /// SelectedProduct changes only on confirm.
        /// </summary>
        private WhProduct tempProduct;
        private RelayCommand confirmCommand;
        private RelayCommand cancelCommand;

        #endregion Private fields


        #region Public properties

        //!Remark: Все внешние свойства доступа к полям класса должны быть public
        //!Remark: Для того, чтобы работало связывание данных UI с полями данных, все такие свойства должны быть у INotifyPropertyChanged
        //!Remark: INotifyPropertyChanged вызывается при изменении внешнего свойства public, но не вызывается при изменении внутреннего поля private
        public WhProduct SelectedProduct
        {
            get => selectedProduct; set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these four inputs trigger recalculation. The amount names that RecalcWhAmounts
            // writes are not in the list, so those writes do not re-enter it.
            if (e.PropertyName == "quantity" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // Prices are taken as tax-inclusive: VAT is extracted from gross, then excise from the
            // rest, and net is what remains. Example: priceOut 56, quantity 2, VAT 12, excise 10
            // gives gross 112, VAT 112*12/112 = 12, excise 100*10/110 = 9.09, net 90.91.
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.quantity;
            TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100.0 + TempProduct.ndsRate),2);
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100.0 + TempProduct.exciseRate), 2);
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
        }

        public WhProduct TempProduct
        {
            get => tempProduct; set
            {
                tempProduct = value;
                OnPropertyChanged("TempProduct");
            }
        }

        /// <summary>
        /// Starts true, so the parameterless constructor yields a read-only view; the other
        /// constructor stores the negation of its argument.
        /// </summary>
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

        public InvoiceProductDetailsViewModel()
        {
            // No handler is attached here, so edits to this clone do not recalculate amounts.
            SelectedProduct = new WhProduct();
            TempProduct = SelectedProduct.Clone();
            
        }


        public InvoiceProductDetailsViewModel(WhProduct product, bool IsEditable)
        {
            IsNotEditable = !IsEditable;
            SelectedProduct = product;
            TempProduct = product.Clone();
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
                        // Acts only when the parameter's class derives directly from Window. Null
                        // or any other parameter leaves everything unchanged and the dialog open.
                        if (obj != null && obj.GetType().BaseType == typeof(Window))
                        {
                            // Copying happens before the window closes, so the caller's product
                            // already holds the edits when ShowDialog returns.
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
                            // Nothing is copied back, so SelectedProduct keeps the values it had
                            // on opening.
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            ((Window)obj).DialogResult = false;
                        }
                    }, null));
            }
        }

        #endregion Commands
    }
}
