/*
 * View models for a WPF panel that lists incoming purchase items and offers choices of
 * registration object, operator and warehouse object. IncomingPurchaseItemsViewModel holds the
 * list and the current selections, and each row of the list is an
 * IncomingPurchaseItemInfoViewModel with four text fields.
 */
using System.Collections.ObjectModel;
using System.Windows;
using LordeRio.Models.Entities;
using Operations = TelbebexUtilityCenter.Operations;

namespace LordeRio.ViewModels {
    public class IncomingPurchaseItemsViewModel : BaseViewModel {
        private IncomingPurchaseItemInfoViewModel selectedItem;
        /// <summary>
        /// Starts as an empty collection. Assigning a new collection through the setter raises no
        /// change notification.
        /// </summary>
        public ObservableCollection<IncomingPurchaseItemInfoViewModel> Items { get; set; } = new ObservableCollection<IncomingPurchaseItemInfoViewModel>();
        public IncomingPurchaseItemsViewModel() {
        }

        /// <summary>
        /// Holds the dispatcher of whichever thread constructs the instance.
        /// </summary>
        private System.Windows.Threading.Dispatcher dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;

        /// <summary>
        /// The panel starts collapsed until something sets PanelVisibility.
        /// </summary>
        private Visibility panelVisibility = Visibility.Collapsed;
        public Visibility PanelVisibility { get { return panelVisibility; } set { SetProperty(ref panelVisibility, value); } }

        public IncomingPurchaseItemInfoViewModel SelectedItem { get { return selectedItem; } set { SetProperty(ref selectedItem, value); } }

        /// <summary>
        /// Null until assigned, unlike Items. The same holds for Operators and WhObjects.
        /// </summary>
        public ObservableCollection<RegistrationObject> RegistrationObjects { get; set; }
        /// <summary>
        /// Starts as a new empty instance, whereas SelectedOperator and SelectedWhObject start as
        /// null.
        /// </summary>
        private RegistrationObject registrationObject = new RegistrationObject();
        /// <summary>
        /// The notification uses a literal property name, so renaming the property means updating
        /// the string here and in the two setters below.
        /// </summary>
        public RegistrationObject SelectedRegistrationObject { get { return registrationObject; } set { registrationObject = value; OnPropertyChanged("SelectedRegistrationObject"); } }

        public ObservableCollection<Operator> Operators { get; set; }
        private Operator selectedOperator;
        public Operator SelectedOperator { get { return selectedOperator; } set { selectedOperator = value; OnPropertyChanged("SelectedOperator"); } }

        public ObservableCollection<Operations.WhObject> WhObjects { get; set; }
        private Operations.WhObject selectedWhObject;
        public Operations.WhObject SelectedWhObject { get { return selectedWhObject; } set { selectedWhObject = value; OnPropertyChanged("SelectedWhObject"); } }
    }

    /// <summary>
    /// One row of the list, pairing VsdcName and SupplierItemCode with a warehouse name and a
    /// warehouse good id, all kept as strings.
    /// </summary>
    public class IncomingPurchaseItemInfoViewModel : BaseViewModel {
        private string vsdcName;
        private string supplierItemCode;
        private string whName;
        private string whGoodId;

        public IncomingPurchaseItemInfoViewModel() {
        }

        public string VsdcName { get { return vsdcName; } set { SetProperty(ref vsdcName, value); } }
        public string SupplierItemCode { get { return supplierItemCode; } set { SetProperty(ref supplierItemCode, value); } }
        public string WhName { get { return whName; } set { SetProperty(ref whName, value); } }
        public string WhGoodId { get { return whGoodId; } set { SetProperty(ref whGoodId, value); } }
    }
}
