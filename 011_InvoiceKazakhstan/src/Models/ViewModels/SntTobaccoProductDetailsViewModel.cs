/*
 * Backs a dialog that edits one tobacco product line of an SNT without changing that line until
 * the user confirms. The given product, or a new blank WhProduct, is kept as SelectedProduct, and
 * the dialog edits a clone held in TempProduct. Edits to the clone's price, quantity or rate
 * fields recalculate the clone's amounts. ConfirmCommand copies the clone's values into the
 * original and closes the window. CancelCommand closes it and leaves the original as it was.
 */
using System;
using System.ComponentModel;
using System.Data.SqlClient;

namespace InvoiceKazakhstan.Models.ViewModels
{
    using InvoiceKazakhstan.Facades;
    using System.Security.Cryptography;
    using System.Security.Cryptography.X509Certificates;
    using System.Windows;
    using System.Windows.Annotations;

    class SntTobaccoProductDetailsViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// The product the dialog was opened for; it receives the edited values only when
        /// ConfirmCommand copies them from TempProduct.
        /// </summary>
        WhProduct selectedProduct;
        public WhProduct SelectedProduct
        {
            get
            {
                return selectedProduct;
            }
            set
            {
                selectedProduct = value;
                this.OnPropertyChanged("SelectedProduct");
            }
        }

        /// <summary>
        /// Working copy the dialog edits; RecalcWhAmounts writes its computed amounts here and
        /// never to SelectedProduct.
        /// </summary>
        WhProduct tempProduct;
        public WhProduct TempProduct
        {
            get
            {
                return tempProduct;
            }
            set
            {
                tempProduct = value;
                this.OnPropertyChanged("TempProduct");
            }
        }

        Boolean isNotEditable = true;
        public Boolean IsNotEditable
        {
            get
            {
                return isNotEditable;
            }
            set
            {
                isNotEditable = value;
                this.OnPropertyChanged("IsNotEditable");
            }
        }

        public SntTobaccoProductDetailsViewModel()
        {
            // With no product given, editability depends on the SNT selected in the session: the
            // line is read-only unless that SNT is a new one.
            this.SelectedProduct = new WhProduct();
            this.IsNotEditable  = !SessionDataManagerFacade.getSelectedMySntInfo().IsNewSnt;
            this.TempProduct = this.SelectedProduct.Clone();
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

         /// <summary>
         /// Both constructors subscribe to TempProduct's changes, so the amounts are
         /// recalculated while the line is edited.
         /// </summary>
         public SntTobaccoProductDetailsViewModel(WhProduct sntProduct, Boolean isEditable)
        {
            // Here editability comes straight from the caller, not from the session.
            this.IsNotEditable = !isEditable;
            this.SelectedProduct = sntProduct;
            this.TempProduct = sntProduct.Clone();
            TempProduct.PropertyChanged += SelectedProduct_PropertyChanged;
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        private RelayCommand confirmCommand;
        public RelayCommand ConfirmCommand
        {
            get
            {
                return confirmCommand ??
                    (
                        confirmCommand = new RelayCommand(obj =>
                        {
                            // Acts only when the parameter's direct base type is Window; a window
                            // derived from another custom window class does nothing.
                            if (obj != null && obj.GetType().BaseType == typeof(Window))
                            {
                                // The clone's values are copied before the handler is removed, so
                                // the original receives the recalculated amounts.
                                this.selectedProduct.CopyValues(TempProduct);

                                TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                                var wnd = obj as Window;
                                wnd.Close();
                            }
                        }
                        ));
            }
        }

        private RelayCommand cancelCommand;
        public RelayCommand CancelCommand
        {
            get
            {
                return cancelCommand ??
                    (
                        cancelCommand = new RelayCommand(obj =>
                        {
                            if (obj != null && obj.GetType().BaseType == typeof(Window))
                            {
                                // Cancelling only detaches the handler; SelectedProduct is left
                                // untouched and the edits stay on the discarded clone.
                                TempProduct.PropertyChanged -= SelectedProduct_PropertyChanged;
                                var wnd = obj as Window;
                                wnd.Close();
                            }
                        }
                        ));
            }
        }

        private void SelectedProduct_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only these five names trigger a recalculation; the amounts it writes use other
            // names, so writing them does not pass this check again.
            if (e.PropertyName == "numberOfPacks" || e.PropertyName == "quantityInPack" || e.PropertyName == "priceOut" || e.PropertyName == "ndsRate" || e.PropertyName == "exciseRate")
            {
                RecalcWhAmounts();
            }
        }

        private void RecalcWhAmounts()
        {
            // Example: priceOut 100 and numberOfPacks 3 give priceWithTax 300; ndsRate 12 gives
            // ndsAmount 300*12/112 = 32.14; exciseRate 10 gives exciseAmount 267.86*10/110 =
            // 24.35; priceWithoutTax = 300 - 32.14 - 24.35 = 243.51.
            this.TempProduct.priceWithTax = this.TempProduct.priceOut * this.TempProduct.numberOfPacks;
            this.TempProduct.ndsAmount = Math.Round(this.TempProduct.priceWithTax * this.TempProduct.ndsRate / (100 + this.TempProduct.ndsRate), 2);
            this.TempProduct.exciseAmount = Math.Round((this.TempProduct.priceWithTax - this.TempProduct.ndsAmount) * this.TempProduct.exciseRate / (100 + this.TempProduct.exciseRate), 2);
            this.TempProduct.priceWithoutTax = this.TempProduct.priceWithTax - this.TempProduct.ndsAmount - this.TempProduct.exciseAmount;
        }
        #endregion

    }
}
