/*
 * Serves a product-detail window that edits a copy of a product rather than the product itself.
 * The copy (TempProduct) is made in each constructor. When the handler is attached, a change to
 * quantity, priceOut, ndsRate or exciseRate on the copy recomputes its priced totals. Confirming
 * hands the copy to CopyValues on SelectedProduct, while cancelling discards it by simply closing.
 * Either way, the handler is removed and the window is closed.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntOilProductDetailsViewModel : INotifyPropertyChanged
    {
        private WhProduct selectedProduct;
        public WhProduct SelectedProduct
        {
            get { return selectedProduct; }
            set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }
        private WhProduct tempProduct;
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
        /// <summary>
        /// This initial true is always overwritten by both constructors.
        /// </summary>
        private bool isNotEditable = true;


        public SntOilProductDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // Reads the currently selected SNT from session data: a product of a new SNT is
            // editable, and every other product is shown read-only.
            IsNotEditable = !Facades.SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;

            TempProduct = SelectedProduct.Clone();
        }        

        public SntOilProductDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            // The caller's flag is stored inverted because the view binds to IsNotEditable.
            IsNotEditable = !IsEditable;

            SelectedProduct = sntProduct;
            // The user edits this clone. The passed product is first written to by ConfirmCommand.
            TempProduct = sntProduct.Clone();
            // The handler is attached to the clone, not the original, so recalculation happens on
            // the values being edited.
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        private RelayCommand confirmCommand;
        public RelayCommand ConfirmCommand
        {
            get
            {
                // The command is created lazily once and then cached in the field.
                return confirmCommand ??
                  (confirmCommand = new RelayCommand(obj =>
                  {
                      // Only an argument whose type derives directly from Window is accepted. For
                      // null or any other object, the command silently does nothing and the window
                      // stays open.
                      if (obj == null || obj.GetType().BaseType != typeof(Window))
                          return;

                      // The edited clone is passed to CopyValues on the original product, and only
                      // after that is the handler detached.
                      selectedProduct.CopyValues(TempProduct);
                      TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                      (obj as Window).Close();
                  }));
            }
        }

        private RelayCommand cancelCommand;
        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                  (cancelCommand = new RelayCommand(obj =>
                  {
                      if (obj == null || obj.GetType().BaseType != typeof(Window))
                          return;

                      // Closing without CopyValues leaves SelectedProduct without the edits made
                      // in TempProduct.
                      TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                      (obj as Window).Close();
                  }));
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The trigger names are compared as exact, case-sensitive strings. They must equal the
            // names WhProduct passes when it raises PropertyChanged, or no recalculation happens.
            if (e.PropertyName == "quantity" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // Gross total = unit price × quantity, e.g. 50 × 4 = 200. With ndsRate 12, the nds
            // part is 200*12/112 = 21.43. With exciseRate 0, the excise part is 0. The net price
            // is then 178.57.
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.quantity;
            TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100 + TempProduct.ndsRate), 2);
            // Excise is computed on the total minus the rounded nds amount, which is why nds must
            // be computed first.
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100 + TempProduct.exciseRate), 2);
            // Subtracting the rounded parts keeps net + nds + excise equal to priceWithTax with no
            // rounding gap.
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
        }

    }
}
