/*
 * Edits one good through a working copy and writes the result back only when the save command
 * runs. The constructor clones the good into TempProduct and builds the editable barcode, profile
 * and declaration lists from it. Commands change these in memory, with NewProfiles and
 * DeleteProfiles recording which profiles must be inserted or deleted. SaveChangesCommand copies
 * fields back to SelectedProduct, applies the profile deletions, inserts and updates, reloads the
 * profile list, updates the good row and replaces its declaration rows, then closes the window.
 * CancelCommand closes the window without calling SaveChanges.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace InvoiceKazakhstan.Models.ViewModels
{
    /// <summary>
    /// Bound as the data context of a good details window; the window instance is passed as the
    /// parameter of the save and cancel commands.
    /// </summary>
    public class GoodRowDetailsViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// The good being edited. Its fields only change inside SaveChanges, and
        /// RestoreBarcodeCommand and RestoreProfileCommand rebuild their lists from it.
        /// </summary>
        private GoodRow selectedProduct;
        public GoodRow SelectedProduct
        {
            get { return selectedProduct; }
            set
            {
                selectedProduct = value;
                OnPropertyChanged("SelectedProduct");
            }
        }

        /// <summary>
        /// Clone of SelectedProduct that the view edits. SaveChanges copies its scalar fields and
        /// flags back to SelectedProduct.
        /// </summary>
        private GoodRow tempProduct;
        public GoodRow TempProduct
        {
            get { return tempProduct; }
            set
            {
                tempProduct = value;
                OnPropertyChanged("TempProduct");
            }
        }

        /// <summary>
        /// Wraps a single barcode string so each code is a separate, editable, change-notifying
        /// item in a bound list.
        /// </summary>
        public class BarCode : INotifyPropertyChanged
        {
            private string code;
            public string Code
            {
                get { return code; }
                set
                {
                    code = value;
                    OnPropertyChanged("Code");
                }
            }


            public event PropertyChangedEventHandler PropertyChanged;
            public void OnPropertyChanged(string prop = "")
            {
                if (PropertyChanged != null)
                    PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        /// <summary>
        /// Flattened view of BarCode1, BarCode2 and the comma-separated BarCode3, built by
        /// GetBarcodes and split back into those three fields by SaveChanges.
        /// </summary>
        public ObservableCollection<BarCode> barcodes;
        public ObservableCollection<BarCode> Barcodes
        {
            get { return barcodes; }
            set
            {
                barcodes = value;
                OnPropertyChanged("Barcodes");
            }
        }

        private BarCode selectedBarcode;
        public BarCode SelectedBarcode
        {
            get { return selectedBarcode; }
            set
            {
                selectedBarcode = value;
                OnPropertyChanged("SelectedBarcode");
            }
        }



        /// <summary>
        /// One declaration row for the good, edited in the view and written by
        /// UpdateDeclarationInfo. Id and GoodId raise no change notification.
        /// </summary>
        public class DeclrationInfo : INotifyPropertyChanged
        {
            private string declarationNumberForSnt;
            public string DeclarationNumberForSnt
            {
                get { return declarationNumberForSnt; }
                set
                {
                    declarationNumberForSnt = value;
                    OnPropertyChanged("DeclarationNumberForSnt");
                }
            }

            private string productNumberInDeclaration;
            public string ProductNumberInDeclaration
            {
                get { return productNumberInDeclaration; }
                set
                {
                    productNumberInDeclaration = value;
                    OnPropertyChanged("ProductNumberInDeclaration");
                }
            }
            private double qtty;
            public double Qtty
            {
                get { return qtty; }
                set
                {
                    qtty = value;
                    OnPropertyChanged("Qtty");
                }
            }


            private int id;
            public int Id
            {
                get { return id; }
                set { id = value; }
            }
              


            private int goodId;
            public int GoodId
            {
                get { return goodId; }
                set { goodId = value; }
            }

            public event PropertyChangedEventHandler PropertyChanged;
            public void OnPropertyChanged(string prop = "")
            {
                if (PropertyChanged != null)
                    PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }

        }

        public ObservableCollection<DeclrationInfo> declarationInfos;
        public ObservableCollection<DeclrationInfo> DeclarationInfos
        {
            get { return declarationInfos; }
            set
            {
                declarationInfos = value;
                OnPropertyChanged("DeclarationInfos");
            }
        }
        private DeclrationInfo selectedDeclarationInfo;
        public DeclrationInfo SelectedDeclarationInfo
        {
            get { return selectedDeclarationInfo; }
            set
            {
                selectedDeclarationInfo = value;
                OnPropertyChanged("SelectedDeclarationInfo");
            }
        }

        /// <summary>
        /// Existing profiles the user removed. SaveChanges calls DeleteRow on each of them before
        /// it writes Profiles.
        /// </summary>
        public ObservableCollection<InvoiceKZGoodsInfoRow> deleteProfiles;
        public ObservableCollection<InvoiceKZGoodsInfoRow> DeleteProfiles
        {
            get { return deleteProfiles; }
            set
            {
                deleteProfiles = value;
                OnPropertyChanged("DeleteProfiles");
            }
        }

        /// <summary>
        /// Profiles created in this dialog and not yet stored. SaveChanges inserts the members of
        /// Profiles found here and updates every other one.
        /// </summary>
        public ObservableCollection<InvoiceKZGoodsInfoRow> newProfiles;
        public ObservableCollection<InvoiceKZGoodsInfoRow> NewProfiles
        {
            get { return newProfiles; }
            set
            {
                newProfiles = value;
                OnPropertyChanged("NewProfiles");
            }
        }

        /// <summary>
        /// The profiles shown and edited in the view. The product constructor and
        /// RestoreProfileCommand fill it through GetProfiles, which always adds at least one row.
        /// </summary>
        public ObservableCollection<InvoiceKZGoodsInfoRow> profiles;
        public ObservableCollection<InvoiceKZGoodsInfoRow> Profiles
        {
            get { return profiles; }
            set
            {
                profiles = value;
                OnPropertyChanged("Profiles");
            }
        }

        private InvoiceKZGoodsInfoRow selectedProfile;
        public InvoiceKZGoodsInfoRow SelectedProfile
        {
            get { return selectedProfile; }
            set
            {
                // Null assignments are ignored, so after a profile has been selected the property
                // keeps its last non-null value.
                if (value != null)
                {
                    selectedProfile = value;
                    OnPropertyChanged("SelectedProfile");
                }
            }
        }

        private bool IsChanged;

        /// <summary>
        /// Builds an empty editor around a new GoodRow. No profile is selected, so the commands
        /// whose CanExecute requires SelectedProfile stay disabled.
        /// </summary>
        public GoodRowDetailsViewModel()
        {
            SelectedProduct = new GoodRow();
            TempProduct = new GoodRow();
            IsChanged = true;
            Barcodes = new ObservableCollection<BarCode>();
            Profiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();

            DeleteProfiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();
            NewProfiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();
            TempProduct.PropertyChanged += TempProduct_PropertyChanged;
            DeclarationInfos = new ObservableCollection<DeclrationInfo>();
        }

        void TempProduct_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            IsChanged = true;
        }

        /// <summary>
        /// Order matters: NewProfiles must exist before GetProfiles runs, because GetProfiles adds
        /// a generated default profile to it when the good has no profiles.
        /// </summary>
        public GoodRowDetailsViewModel(GoodRow product)
        {
            SelectedProduct = product;
            // All later edits go to this copy, so the view never changes SelectedProduct's fields
            // directly.
            TempProduct = SelectedProduct.Clone();

            DeleteProfiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();
            NewProfiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();

            Barcodes = GetBarcodes(TempProduct);
            Profiles = GetProfiles(TempProduct);
            // Declarations are loaded by the good's Id, not taken from the GoodRow object.
            DeclarationInfos = GetDeclrationInfos(TempProduct.Id);
            // Safe because GetProfiles always returns at least one row: either the good's existing
            // profiles or a generated default.
            SelectedProfile = Profiles[0];

            // Subscribed after the lists are built. The save and cancel commands remove the
            // handler before closing the window.
            TempProduct.PropertyChanged += TempProduct_PropertyChanged;

        }


        /// <summary>
        /// Returns the good's profiles in list order. When the good has none, it creates a single
        /// default profile, marks it IsDefault = 1 and queues it in NewProfiles so that saving
        /// inserts it. The default takes its Name from the TempProduct property and its GoodId from
        /// SelectedProduct, whichever product is passed in.
        /// </summary>
        private ObservableCollection<InvoiceKZGoodsInfoRow> GetProfiles(GoodRow tempProduct)
        {
            ObservableCollection<InvoiceKZGoodsInfoRow> profiles = new ObservableCollection<InvoiceKZGoodsInfoRow>();
            if (tempProduct.InvoiceKZGoodsInfoRowList.Count > 0)
            {
                foreach (InvoiceKZGoodsInfoRow profile in tempProduct.InvoiceKZGoodsInfoRowList)
                {
                    profiles.Add(profile);
                }
            }
            else
            {
                InvoiceKZGoodsInfoRow defaultProfile = new InvoiceKZGoodsInfoRow()
                {
                    Name = TempProduct.Name,
                    IsDefault = 1,
                    GoodId = SelectedProduct.Id
                };
                NewProfiles.Add(defaultProfile);
                profiles.Add(defaultProfile);
                IsChanged = true;
            }
            return profiles;
        }

        /// <summary>
        /// Builds the barcode list from the product's three fields. BarCode1 and BarCode2 are added
        /// only if non-empty. BarCode3 is split on commas, and each piece is trimmed and added,
        /// including empty pieces. Example: BarCode1 "A", BarCode2 empty, BarCode3 "B, C" gives [A,
        /// B, C]. SaveChanges would then write A, B and "C", so codes shift into the empty slot.
        /// </summary>
        private ObservableCollection<BarCode> GetBarcodes(GoodRow tempProduct)
        {
            ObservableCollection<BarCode> barCodes = new ObservableCollection<BarCode>();
            if (!string.IsNullOrEmpty(tempProduct.BarCode1))
            {
                barCodes.Add(new BarCode() { Code = tempProduct.BarCode1 });
            }
            if (!string.IsNullOrEmpty(tempProduct.BarCode2))
            {
                barCodes.Add(new BarCode() { Code = tempProduct.BarCode2 });
            }
            if (!string.IsNullOrEmpty(tempProduct.BarCode3))
            {
                foreach (string additionBarCode in tempProduct.BarCode3.Split(','))
                {
                    barCodes.Add(new BarCode() { Code = additionBarCode.Trim() });
                }
            }
            return barCodes;
        }

        /// <summary>
        /// Maps each stored declaration row for the good into a bindable DeclrationInfo, in the
        /// order the list returns them.
        /// </summary>
        private ObservableCollection<DeclrationInfo> GetDeclrationInfos(int goodID)
        {
            ObservableCollection<DeclrationInfo> result = new ObservableCollection<DeclrationInfo>();
            Models.WhProDB.InvoiceKZ.InvoiceKZDeclarationInfoRow.GetDeclrationInfoList(goodID).ForEach(info =>
                {
                    result.Add(new ViewModels.GoodRowDetailsViewModel.DeclrationInfo()
                    {
                        Id = info.GoodId,
                        GoodId = info.GoodId,
                        DeclarationNumberForSnt = info.DeclarationNumberForSnt,
                        ProductNumberInDeclaration = info.ProductNumberInDeclaration,
                        Qtty = info.Qtty,
                    });
                });
            return result;
        }

        #region Comands
        #region SaveChangesCommand
        /// <summary>
        /// Raises PropertyChanged for the named property; with no subscribers nothing happens.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string prop = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        /// <summary>
        /// Created once on first access and reused afterwards. It acts only when the parameter's
        /// direct base type is Window, which is the case for a window class derived straight from
        /// Window; a null or other parameter does nothing. If SaveChanges throws outside its own
        /// try blocks, the handler is not removed and the window stays open.
        /// </summary>
        RelayCommand saveChangesCommand;
        public RelayCommand SaveChangesCommand
        {
            get
            {
                return
                 saveChangesCommand ??
                  (saveChangesCommand = new RelayCommand(obj =>
                  {
                      if (obj !=null && obj.GetType().BaseType == typeof(System.Windows.Window))
                      {
                          SaveChanges();
                          TempProduct.PropertyChanged -= TempProduct_PropertyChanged;
                          (obj as System.Windows.Window).Close();
                      }
                  }));
            }
        }


        /// <summary>
        /// Order of writes: copy scalar fields, rebuild barcodes, delete queued profiles, insert or
        /// update the remaining profiles, write the ignored and VS flags, reload the profile list,
        /// update the good row, then replace the declaration rows.
        /// </summary>
        private void SaveChanges()
        {
            Facades.SessionDataManagerFacade.WriteLog("Try to set properties");
            SelectedProduct.Code = TempProduct.Code;
            SelectedProduct.IsIgnored = TempProduct.IsIgnored;
            SelectedProduct.IsVS = TempProduct.IsVS;
            SelectedProduct.Name = TempProduct.Name;
            SelectedProduct.Name2 = TempProduct.Name2;
            SelectedProduct.PriceIn = TempProduct.PriceIn;
            SelectedProduct.PriceOut2 = TempProduct.PriceOut2;

            // Cleared first so that barcodes removed in the view do not survive in fields the list
            // no longer fills.
            SelectedProduct.BarCode1 = String.Empty;
            SelectedProduct.BarCode2 = String.Empty;
            SelectedProduct.BarCode3 = String.Empty;
            // The first two codes go to BarCode1 and BarCode2 and the rest are joined into
            // BarCode3. Example: [A, B, C, D] gives BarCode1 A, BarCode2 B, BarCode3 "C,D"; the i
            // > 2 test puts a comma before every extra code except the first.
            if (Barcodes.Count != 0)
            {
                if (Barcodes.Count == 1)
                {
                    SelectedProduct.BarCode1 = Barcodes[0].Code;
                }
                else if (Barcodes.Count == 2)
                {
                    SelectedProduct.BarCode1 = Barcodes[0].Code;
                    SelectedProduct.BarCode2 = Barcodes[1].Code;
                }
                else
                {
                    SelectedProduct.BarCode1 = Barcodes[0].Code;
                    SelectedProduct.BarCode2 = Barcodes[1].Code;
                    for (int i = 2; i < Barcodes.Count; i++)
                    {
                        SelectedProduct.BarCode3 += (i > 2 ? "," : String.Empty) + Barcodes[i].Code;
                    }
                }
            }

            Facades.SessionDataManagerFacade.WriteLog($"Try to Delete Profiles({DeleteProfiles.Count})");
            // Runs outside the try block, so an exception here stops SaveChanges before any
            // profile is inserted or updated.
            foreach (InvoiceKZGoodsInfoRow profile in DeleteProfiles)
            {
                profile.DeleteRow();
            }
            // An exception is logged and ends the loop, so later profiles are not written, but the
            // rest of the save still runs.
            try
            {
                foreach (InvoiceKZGoodsInfoRow profile in Profiles)
                {
                    if (NewProfiles.Contains(profile))
                    {
                        Facades.SessionDataManagerFacade.WriteLog($"Try to insert GoodsInfoRow ({profile.Id})\n");
                        InvoiceKZGoodsInfoRow.InsertGoodsInfoRow(profile);
                    }
                    else
                    {
                        Facades.SessionDataManagerFacade.WriteLog($"Try to update GoodsInfoRow ({profile.Id})\n");
                        profile.UpdateRow();
                    }
                }
            }
            catch (Exception ex)
            {
                Facades.SessionDataManagerFacade.WriteLog("Save profiles exception\n" + ex.Message);
            }

            Facades.SessionDataManagerFacade.WriteLog("Save final stage");
            // Both flags are written by the good's id from TempProduct values, separately from the
            // profile rows.
            InvoiceKZGoodsInfoRow.MarkGoodAsIgnored(SelectedProduct.Id, TempProduct.IsIgnored);
            InvoiceKZGoodsInfoRow.MarkGoodAsVS(SelectedProduct.Id, TempProduct.IsVS);
            // Reloaded from storage so that the product's list reflects the deletions and inserts
            // just made, rather than the dialog's own collection.
            SelectedProduct.InvoiceKZGoodsInfoRowList.Clear();
            SelectedProduct.LoadInvoiceKZGoodsInfoList(SelectedProduct.Id);
            SelectedProduct.UpdateRow();

            Facades.SessionDataManagerFacade.WriteLog("Try to update DeclarationInfo\n");
            // Declarations are written last, after the good row has been updated.
            UpdateDeclarationInfo(DeclarationInfos);
        }

        /// <summary>
        /// Replaces the stored set rather than comparing it. Every row of the good is removed, then
        /// each row in the list is inserted under its own GoodId. Any exception is logged and shown,
        /// and a failure part-way leaves only the rows inserted so far.
        /// </summary>
        private void UpdateDeclarationInfo(ObservableCollection<DeclrationInfo> declarationInfos)
        {
            try
            {
                Models.WhProDB.InvoiceKZ.InvoiceKZDeclarationInfoRow.RemoveDeclrationInfoList(SelectedProduct.Id);
                foreach (DeclrationInfo info in declarationInfos)
                {
                    Models.WhProDB.InvoiceKZ.InvoiceKZDeclarationInfoRow.InsertDeclrationInfoList(info.GoodId, info.DeclarationNumberForSnt, info.ProductNumberInDeclaration, info.Qtty);
                }
            }
            catch (Exception ex)
            {
                Facades.SessionDataManagerFacade.WriteLog("Save DeclarationInfo exception\n" + ex.Message);
                Facades.SessionDataManagerFacade.ShowMessage(ex.Message);
            }
        }



        #endregion


        #region CancelCommand
        /// <summary>
        /// Created once and reused. It uses the same direct-Window-subclass check as the save
        /// command and never calls SaveChanges, so nothing is written to storage.
        /// </summary>
        RelayCommand cancelCommand;
        public RelayCommand CancelCommand
        {
            get
            {
                return
                 cancelCommand ??
                  (cancelCommand = new RelayCommand(obj =>
                  {
                      if (obj != null && obj.GetType().BaseType == typeof(System.Windows.Window))
                      {
                          TempProduct.PropertyChanged -= TempProduct_PropertyChanged;
                          (obj as System.Windows.Window).Close();
                      }
                  }));
            }
        }
        #endregion


        #region add barcode Command
        RelayCommand addBarcodeCommand;
        public RelayCommand AddBarcodeCommand
        {
            get
            {
                return
                 addBarcodeCommand ??
                  (addBarcodeCommand = new RelayCommand(obj =>
                  {

                      // A blank entry is added only when no entry is already blank, so at most one
                      // empty row is pending at a time; a null Code counts as non-blank.
                      if (Barcodes.All(b => b.Code != String.Empty))
                      {
                          Barcodes.Add(new BarCode() { Code = String.Empty });
                      }
                      IsChanged = true;
                  }));
            }
        }
        #endregion


        #region addDeclarationInfoCommand
        RelayCommand addDeclarationInfoCommand;
        public RelayCommand AddDeclarationInfoCommand
        {
            get
            {
                return
                 addDeclarationInfoCommand ??
                  (addDeclarationInfoCommand = new RelayCommand(obj =>
                  {

                      // Same rule as for barcodes: a new row is added only when every
                      // DeclarationNumberForSnt is non-empty. It carries SelectedProduct.Id so
                      // that UpdateDeclarationInfo inserts it under this good.
                      if (DeclarationInfos.All(b => b.DeclarationNumberForSnt != String.Empty))
                      {
                          DeclarationInfos.Add(new DeclrationInfo() { DeclarationNumberForSnt = String.Empty, GoodId = SelectedProduct.Id });
                          IsChanged = true;
                      }

                  }));
            }
        }
        #endregion


        #region removeDeclarationInfoCommand
        RelayCommand removeDeclarationInfoCommand;
        public RelayCommand RemoveDeclarationInfoCommand
        {
            get
            {
                return
                 removeDeclarationInfoCommand ??
                  (removeDeclarationInfoCommand = new RelayCommand(obj =>
                  {
                      // Removal only changes the in-memory list; the stored rows are replaced as a
                      // whole when the good is saved.
                      if (SelectedDeclarationInfo != null)
                      {
                          DeclarationInfos.Remove(SelectedDeclarationInfo);
                          IsChanged = true;
                      }
                  }));
            }
        }
        #endregion


        #region remove barcode Command
        RelayCommand removeBarcodeCommand;
        public RelayCommand RemoveBarcodeCommand
        {
            get
            {
                return
                 removeBarcodeCommand ??
                  (removeBarcodeCommand = new RelayCommand(obj =>
                  {
                      // A null selection removes nothing, but the change flag is still set.
                      if (SelectedBarcode != null)
                      {
                          Barcodes.Remove(SelectedBarcode);
                      }
                      IsChanged = true;
                  }));
            }
        }
        #endregion

        #region restore barcodes Command
        RelayCommand restoreBarcodeCommand;
        public RelayCommand RestoreBarcodeCommand
        {
            get
            {
                return
                 restoreBarcodeCommand ??
                  (restoreBarcodeCommand = new RelayCommand(obj =>
                  {
                      // Discards barcode edits by rebuilding from SelectedProduct's stored fields.
                      // Assigning a new collection raises the Barcodes notification so the view
                      // rebinds; SelectedBarcode is left as it was.
                      Barcodes = GetBarcodes(SelectedProduct);
                  }));
            }
        }
        #endregion



        #region add New profile Command
        RelayCommand addNewProfileCommand;
        public RelayCommand AddNewProfileCommand
        {
            get
            {
                return
                 addNewProfileCommand ??
                  (addNewProfileCommand = new RelayCommand(obj =>
                  {
                      // The suffix is the profile count before adding. Example: name "Milk" with 2
                      // profiles gives "Milk(2)". IsDefault is left at its initial value.
                      InvoiceKZGoodsInfoRow newProfile = new InvoiceKZGoodsInfoRow()
                      {
                          Name = TempProduct.Name + "(" + Profiles.Count.ToString() + ")",
                          GoodId = SelectedProduct.Id
                      };
                      NewProfiles.Add(newProfile);
                      Profiles.Add(newProfile);
                      IsChanged = true;
                  }));
            }
        }
        #endregion


        #region delete profile Command
        RelayCommand deleteProfileCommand;
        public RelayCommand DeleteProfileCommand
        {
            get
            {
                return
                 deleteProfileCommand ??
                  (deleteProfileCommand = new RelayCommand(obj =>
                  {
                      // An unsaved profile is just dropped from NewProfiles; a stored one is
                      // queued in DeleteProfiles so that SaveChanges calls DeleteRow on it.
                      if (NewProfiles.Contains(SelectedProfile))
                      {
                          NewProfiles.Remove(SelectedProfile);
                      }
                      else
                      {
                          DeleteProfiles.Add(SelectedProfile);
                      }
                      Profiles.Remove(SelectedProfile);

                      // Keeps at least one profile in the list by adding a new default, queued for
                      // insert, when the last one is removed.
                      if (Profiles.Count == 0)
                      {
                          InvoiceKZGoodsInfoRow defaultProfile = new InvoiceKZGoodsInfoRow()
                          {
                              Name = TempProduct.Name,
                              GoodId = SelectedProduct.Id,
                              IsDefault = 1
                          };
                          NewProfiles.Add(defaultProfile);
                          Profiles.Add(defaultProfile);
                      }
                      IsChanged = true;
                  }, (obj) => SelectedProfile != null));
            }
        }
        #endregion


        #region restoreProfileCommand
        RelayCommand restoreProfileCommand;
        public RelayCommand RestoreProfileCommand
        {
            get
            {
                return
                 restoreProfileCommand ??
                  (restoreProfileCommand = new RelayCommand(obj =>
                  {
                      // Both queues are cleared before GetProfiles runs, because GetProfiles may
                      // queue a fresh default profile in NewProfiles that must not be cleared.
                      DeleteProfiles.Clear();
                      NewProfiles.Clear();
                      Profiles = GetProfiles(SelectedProduct);
                      // Safe because GetProfiles always returns at least one row.
                      SelectedProfile = Profiles[0];
                  }));
            }
        }
        #endregion

        #region setAsDefaultCommand
        RelayCommand setAsDefaultCommand;
        public RelayCommand SetAsDefaultCommand
        {
            get
            {
                return
                 setAsDefaultCommand ??
                  (setAsDefaultCommand = new RelayCommand(obj =>
                  {
                      foreach (InvoiceKZGoodsInfoRow profile in Profiles)
                      {
                          // Sets IsDefault to 1 on the selected profile and to 0 on every other
                          // profile in the list.
                          profile.IsDefault = profile == SelectedProfile ? 1 : 0;
                      }
                      IsChanged = true;
                  }, (obj) => SelectedProfile != null));
            }
        }
        #endregion

        #region selectCodeCommand
        RelayCommand selectGsvsCodeCommand;
        public RelayCommand SelectGsvsCodeCommand
        {
            get
            {
                return
                 selectGsvsCodeCommand ??
                  (selectGsvsCodeCommand = new RelayCommand(obj =>
                  {
                      // The shared code and name are cleared before the dialog opens, so a
                      // cancelled or empty choice is not mistaken for an earlier selection.
                      Facades.SessionDataManagerFacade.SetGsvsCode(String.Empty);
                      Facades.SessionDataManagerFacade.SetTnvedName(String.Empty);
                      UserControls.GsvsCodesManagerWindow gsvsCodesManagerWindow = new UserControls.GsvsCodesManagerWindow();
                      // The facade's Loaded handler is attached before ShowDialog, which blocks
                      // until the code window closes.
                      gsvsCodesManagerWindow.Loaded += Facades.SessionDataManagerFacade.OnWindowLoaded;
                      if(gsvsCodesManagerWindow.ShowDialog() == true)
                      {
                          string gsvsCode = Facades.SessionDataManagerFacade.GetGsvsCode();
                          // The name is applied whenever the dialog returns true, even when the
                          // code below has no '-' and the codes are left unchanged.
                          SelectedProfile.TnvedName = Facades.SessionDataManagerFacade.GetTnvedName();
                          // The code is split on '-': the first part becomes KpvedCode, and the
                          // second part, cut at the first '/', becomes TnvedCode. Example: "X-Y/Z"
                          // gives KpvedCode "X" and TnvedCode "Y".
                          string[] codeParts = gsvsCode.Split('-');
                          if (codeParts.Length > 1)
                          {
                              SelectedProfile.KpvedCode = codeParts[0];
                              SelectedProfile.TnvedCode = codeParts[1].Split('/')[0];
                          }
                          IsChanged = true;
                      }
                  }, (obj) => SelectedProfile != null));
            }
        }
        #endregion


        #endregion

    }
}
