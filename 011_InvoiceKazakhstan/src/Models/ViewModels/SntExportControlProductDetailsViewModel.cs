/*
 * Backs a product-detail dialog where the user edits a cloned TempProduct while SelectedProduct
 * keeps its values until confirmation. When the handler is attached to the clone's
 * PropertyChanged, a change to quantity, priceOut, ndsRate or exciseRate recomputes the clone's
 * gross total, nds amount, excise amount and net price. ConfirmCommand passes the clone to
 * CopyValues on the original and closes the window. CancelCommand closes it without that call.
 * Both commands detach the handler before closing.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace InvoiceKazakhstan.Models.ViewModels
{
    public class SntExportControlProductDetailsViewModel : INotifyPropertyChanged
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

        private bool isNotEditable = true;
        public SntExportControlProductDetailsViewModel()
        {
            SelectedProduct = new WhProduct();
            // Editability follows the session's selected SNT: only a new SNT gives an editable
            // dialog, and any existing one opens read-only.
            IsNotEditable = !Facades.SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;

            TempProduct = SelectedProduct.Clone();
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

        public SntExportControlProductDetailsViewModel(WhProduct sntProduct, bool IsEditable)
        {
            IsNotEditable = !IsEditable;

            SelectedProduct = sntProduct;
            // The dialog binds its edits to this clone, so the product passed in is not written to
            // by this class before ConfirmCommand runs.
            TempProduct = sntProduct.Clone();
            // This subscription drives the automatic recalculation while the user types. Both
            // commands remove it before the window closes.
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
                // The command is created on first access and the same instance is returned
                // afterwards.
                return confirmCommand ??
                  (confirmCommand = new RelayCommand(obj =>
                  {
                      // The parameter must be an object whose type derives directly from Window.
                      // If it is null or anything else, the command returns without copying or
                      // closing.
                      if (obj == null || obj.GetType().BaseType != typeof(Window))
                          return;

                      // This is the only step that hands the edited values to SelectedProduct.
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

                      // Cancel never calls CopyValues, so nothing typed into TempProduct is handed
                      // to SelectedProduct.
                      TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                      (obj as Window).Close();
                  }));
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these four inputs trigger recalculation. The fields that RecalcWhAmounts writes
            // are not in this list, so its own writes cannot re-enter it through this handler.
            if (e.PropertyName == "quantity" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // priceOut is treated as a gross unit price, and each tax is taken out of the gross
            // total with rate/(100+rate) and rounded to 2 places. Example: priceOut 100 and
            // quantity 3 give 300. ndsRate 12 gives 300*12/112 = 32.14. exciseRate 10 on the
            // remaining 267.86 gives 24.35. The net price is 243.51.
            TempProduct.priceWithTax = TempProduct.priceOut * TempProduct.quantity;
            TempProduct.ndsAmount = Math.Round(TempProduct.priceWithTax * TempProduct.ndsRate / (100 + TempProduct.ndsRate), 2);
            // Excise is extracted from the amount left after nds, so ndsAmount must be assigned
            // before this line.
            TempProduct.exciseAmount = Math.Round((TempProduct.priceWithTax - TempProduct.ndsAmount) * TempProduct.exciseRate / (100 + TempProduct.exciseRate), 2);
            // The net price is found by subtracting the rounded amounts, so the three parts always
            // add back exactly to priceWithTax.
            TempProduct.priceWithoutTax = TempProduct.priceWithTax - TempProduct.ndsAmount - TempProduct.exciseAmount;
        }

    }
}
