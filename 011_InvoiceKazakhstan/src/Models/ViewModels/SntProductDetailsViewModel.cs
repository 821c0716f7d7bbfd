/*
 * Holds the state for a product-detail window in which the user edits TempProduct, a clone,
 * instead of SelectedProduct. In both constructors, the clone's PropertyChanged is wired to a
 * handler. That handler recomputes the clone's gross, nds, excise and net amounts whenever
 * quantity, priceOut, ndsRate or exciseRate changes. ConfirmCommand passes the clone to CopyValues
 * on SelectedProduct, and CancelCommand skips that call. Both commands unhook the handler and
 * close the window.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntProductDetailsViewModel : INotifyPropertyChanged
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

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these four input properties lead to recalculation. The outputs written by
            // RecalcWhAmounts are not in the list, so they cannot re-trigger it through this
            // handler.
            if (e.PropertyName == "quantity" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // Example: priceOut 100 × quantity 2 = 200. ndsRate 12 gives 200*12/112 = 21.43.
            // exciseRate 10 on 178.57 gives 16.23. priceWithoutTax is then 200 - 21.43 - 16.23 =
            // 162.34.
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.quantity;
            TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100 + TempProduct.ndsRate), 2);
            // Excise is extracted after nds, from the gross total minus ndsAmount, so the order of
            // these assignments matters.
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100 + TempProduct.exciseRate), 2);
            // Subtracting the rounded amounts keeps net + nds + excise equal to priceWithTax
            // exactly.
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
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
        /// This default of true is replaced in each constructor.
        /// </summary>
        private bool isNotEditable = true;

        public SntProductDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // Only a new SNT in the session makes this default dialog editable.
            IsNotEditable = !Facades.SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;

            TempProduct = SelectedProduct.Clone();
            // This constructor also hooks the handler, so a blank product recalculates as it is
            // filled in.
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

        public SntProductDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            IsNotEditable = !IsEditable;

            SelectedProduct = sntProduct;
            // The clone takes all edits, leaving the passed product unchanged by this class until
            // ConfirmCommand.
            TempProduct = sntProduct.Clone();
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
                // The command is created once on first access and then cached.
                return confirmCommand ??
                  (confirmCommand = new RelayCommand(obj =>
                  {
                      // The parameter must be an object whose type derives directly from Window.
                      // For null or any other value, nothing is copied and nothing closes.
                      if (obj == null || obj.GetType().BaseType != typeof(Window))
                          return;

                      // This is the only place where the edits in TempProduct are passed on to
                      // SelectedProduct.
                      SelectedProduct.CopyValues(TempProduct);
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

                      // Cancelling leaves out CopyValues and only unhooks the handler from the
                      // clone before closing.
                      TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;

                      (obj as Window).Close();
                  }));
            }
        }
    }
}
