/*
 * Drives a detail window for a product whose total is based on packageQuantity rather than
 * quantity. All editing happens on TempProduct, a clone of the product. While the handler is
 * attached, changes to packageQuantity, priceOut, ndsRate or exciseRate on the clone recompute its
 * gross, nds, excise and net amounts. ConfirmCommand passes the clone to CopyValues on the
 * original before closing. CancelCommand only detaches the handler and closes.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntOtherProductWithDigitalMarkDetailsViewModel : INotifyPropertyChanged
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
        private bool isNotEditable = true;


        public SntOtherProductWithDigitalMarkDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // The dialog is editable only when the SNT selected in the session is new.
            IsNotEditable = !Facades.SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;

            TempProduct = SelectedProduct.Clone();
        }      

        public SntOtherProductWithDigitalMarkDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            // The constructor's IsEditable flag is stored negated, so true means the fields can be
            // changed.
            IsNotEditable = !IsEditable;

            SelectedProduct = sntProduct;
            // The window works on this clone, so SelectedProduct is not written to by this class
            // before confirmation.
            TempProduct = sntProduct.Clone();
            // From here on, edits to the clone trigger recalculation until either command removes
            // the handler.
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
                // The command is built on first read and the same instance is reused afterwards.
                return confirmCommand ??
                  (confirmCommand = new RelayCommand(obj =>
                  {
                      // The command requires the window itself as its parameter, and that window's
                      // type must derive directly from Window. Anything else makes the command a
                      // no-op.
                      if (obj == null || obj.GetType().BaseType != typeof(Window))
                          return;

                      // The edited clone is passed to CopyValues on the original product, which is
                      // the step that commits the edits.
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

                      // Cancelling leaves out CopyValues, so SelectedProduct receives nothing from
                      // the clone.
                      TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;

                      (obj as Window).Close();
                  }));
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The trigger here is packageQuantity, not quantity, so changing quantity alone does
            // not recalculate the totals in this window.
            if (e.PropertyName == "packageQuantity" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate" )
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // Gross total = priceOut × packageQuantity. Example: 20 × 5 = 100. ndsRate 12 gives
            // 100*12/112 = 10.71. exciseRate 5 on the remaining 89.29 gives 89.29*5/105 = 4.25.
            // The net price is 85.04.
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.packageQuantity;
            TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100 + TempProduct.ndsRate), 2);
            // The excise is taken from the amount left after nds, so it depends on ndsAmount being
            // set first.
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100 + TempProduct.exciseRate), 2);
            // Subtracting the already rounded parts makes the parts add back exactly to
            // priceWithTax.
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
        }

    }
}
