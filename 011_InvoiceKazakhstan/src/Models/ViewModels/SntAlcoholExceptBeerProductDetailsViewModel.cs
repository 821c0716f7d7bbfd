/*
 * Backs a dialog for editing one product line that is counted in containers. The view edits
 * TempProduct, a clone of the product handed in, and SelectedProduct only receives the clone's
 * values through CopyValues on confirm. When the clone's handler is attached, changes to
 * containerCount, priceOut, ndsRate or exciseRate recompute its total with tax, ndsAmount,
 * exciseAmount and priceWithoutTax. Confirm and Cancel both detach the handler and close the
 * window.
 */
using InvoiceKazakhstan.Facades;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;


namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntAlcoholExceptBeerProductDetailsViewModel : INotifyPropertyChanged
    {
        private WhProduct selectedProduct;
        private WhProduct tempProduct;

        private RelayCommand confirmCommand;
        private RelayCommand cancelCommand;

        public WhProduct SelectedProduct
        {
            get { return selectedProduct; }
            set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }
        public WhProduct TempProduct
        {
            get { return tempProduct; }
            set
            {
                tempProduct = value;
                OnPropertyChanged("TempProduct");
            }
        }
        public bool IsNotEditable
        {
            get { return isNotEditable; }
            set
            {
                isNotEditable = value;
                OnPropertyChanged("IsNotEditable");
            }
        }
        private bool isNotEditable = true;
        public SntAlcoholExceptBeerProductDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // Editability comes from the session's selected SNT: the fields can be edited only
            // when IsNewSnt is true.
            IsNotEditable = !SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;
            TempProduct = SelectedProduct.Clone();
        }
        public SntAlcoholExceptBeerProductDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            IsNotEditable = !IsEditable;
            SelectedProduct = sntProduct;


            TempProduct = sntProduct.Clone();


            // Subscribed after cloning, so the values copied in by Clone do not trigger a
            // recalculation; only later edits to the clone do.
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        // Создаем событие PropertyChanged
        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                    (confirmCommand = new RelayCommand(obj =>
                    {
                        // Only an object whose class derives directly from Window passes this
                        // check. For null or anything else, the command does nothing.
                        if (obj != null && obj.GetType().BaseType == typeof(System.Windows.Window))
                        {
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            selectedProduct.CopyValues(TempProduct);
                          
                            ((System.Windows.Window)obj).Close();
                        }
                    }));
            }
        }
        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                    (cancelCommand = new RelayCommand(obj =>
                    {
                        if (obj != null && obj.GetType().BaseType == typeof(System.Windows.Window))
                        {
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            ((System.Windows.Window)obj).Close();

                        }
                    }));
            }
        }
        #region Обработчики событий
        // обработка события изменения свойств calculatable объекта
        void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these four inputs trigger a recalculation. None of the fields that
            // RecalcWhAmounts writes is in this list, so writing them does not re-enter this
            // handler.
            if (e.PropertyName == "containerCount" ||
                e.PropertyName == "priceOut" ||
                e.PropertyName == "ndsRate" ||
                e.PropertyName == "exciseRate"
                )
            {
                RecalcWhAmounts();
            }
        }

        /// <summary>
        /// Each rate is a percentage already contained in the amount it is taken from. Excise is
        /// taken from the total after ndsAmount is removed. Example: priceOut 100, containerCount
        /// 2, ndsRate 12, exciseRate 10 give a total of 200, ndsAmount 21.43, exciseAmount
        /// round(178.57*10/110) = 16.23, and priceWithoutTax 162.34. With exciseRate 0,
        /// exciseAmount is 0.
        /// </summary>
        private void RecalcWhAmounts()
        {
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.containerCount;
            TempProduct.ndsAmount = Math.Round(
                    TempProduct.priceWithTax * TempProduct.ndsRate / (100 + TempProduct.ndsRate), 2);
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) *
                TempProduct.exciseRate / (100 + TempProduct.exciseRate), 2);
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
        }
        #endregion
    }
}
