/*
 * Lets the user pick one of the given profiles and re-opens the session under that profile's TIN.
 * The view model built from the array holds the selection; on click the current session is closed,
 * the TIN is stored in session data and a new session is started.
 */
using System.Windows;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models.ViewModels;
using InvoiceKazakhstan.SessionService;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Логика взаимодействия для ChoseProfileWindow.xaml
    /// </summary>
    public partial class ChoseProfileWindow : Window
    {
        public ChoseProfileWindow(profileInfo[] profileInfos)
        {
            this.InitializeComponent();
            var model = new ChoseProfileViewModel(profileInfos);
            this.DataContext = model;
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            var model = this.DataContext as ChoseProfileViewModel;
            // A profile must be selected before the click, since a null SelectedProfile makes
            // reading tin throw NullReferenceException.
            var profile = model.SelectedProfile;

            var tin = profile.tin;
            SessionServiceOperationsFacade.CloseSession();

            // The TIN is stored only after the old session is closed and before StartSession is
            // called.
            SessionDataManagerFacade.setUserTin(tin);
            var started = SessionServiceOperationsFacade.StartSession();

            // Setting DialogResult also closes the window and returns from ShowDialog whether the session started.
            this.DialogResult = started;
        }
    }
}
