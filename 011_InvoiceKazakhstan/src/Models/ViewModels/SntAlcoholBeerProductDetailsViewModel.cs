/*
 * Backs a dialog for editing one product line that is counted in containers. The view edits
 * TempProduct, a clone of the product handed in. SelectedProduct only receives the clone's values
 * through CopyValues when the user confirms. While the dialog is open, changes to containerCount,
 * priceOut, ndsRate or exciseRate on the clone recompute its total with tax, ndsAmount,
 * exciseAmount and priceWithoutTax. Confirm and Cancel both detach the recalculation handler.
 */
using InvoiceKazakhstan.Facades;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntAlcoholBeerProductDetailsViewModel : INotifyPropertyChanged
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
        private bool isNotEditable = true;
        public SntAlcoholBeerProductDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // Editability comes from the session's selected SNT: the fields can be edited only
            // when IsNewSnt is true.
            IsNotEditable = !SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;
            TempProduct = SelectedProduct.Clone();
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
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
        public SntAlcoholBeerProductDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            IsNotEditable = !IsEditable;
            SelectedProduct = sntProduct;


            TempProduct = sntProduct.Clone();

    
              // Subscribed after cloning, so only edits made in the dialog trigger a
              // recalculation, not the values copied in by Clone.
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
                            // Setting DialogResult closes a window opened with ShowDialog and
                            // makes that ShowDialog call return true.
                            selectedProduct.CopyValues(TempProduct);
                            TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                            ((System.Windows.Window)obj).DialogResult = true;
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
            // Only these four inputs trigger a recalculation. The fields that RecalcWhAmounts
            // writes are not in this list, so writing them cannot start another pass through this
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
        /// Works down from the total with tax. Each rate is a percentage already contained in the
        /// amount it is taken from, and excise is taken from the total after ndsAmount is removed.
        /// Example: priceOut 100, containerCount 2, ndsRate 12, exciseRate 10 give a total of 200,
        /// ndsAmount round(200*12/112) = 21.43, exciseAmount round(178.57*10/110) = 16.23, and
        /// priceWithoutTax 162.34. Math.Round rounds halves to even by default.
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
