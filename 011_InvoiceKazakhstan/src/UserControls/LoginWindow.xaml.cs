using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using InvoiceKazakhstan.Facades;
using InvoiceKazakhstan.Models.ViewModels;
using System.Windows.Interop;
using System.Windows.Input;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Interaction logic for LoginWindow.xaml
    /// </summary>
    public partial class LoginWindow : Window
    {
        /// <summary>
        /// Поток фоновой работы
        /// </summary>
        private BackgroundWorker bgw = new BackgroundWorker();

        /// <summary>
        /// Флаг создания сессии
        /// </summary>
        private bool flag = false;

        /// <summary>
        /// Конструктор
        /// </summary>
        public LoginWindow()
        {
            InitializeComponent();

            var model = new LoginViewModel();

            // Fields are prefilled with the last saved password and auth certificate PIN.
            this.password.Password = SessionDataManagerFacade.LoadLastUserPassword();

            this.authPin.Password = SessionDataManagerFacade.LoadLastAuthCertPin();

            this.DataContext = model;

            // RunWorkerCompleted is raised on the UI thread here, so CloseDialog may touch
            // DialogResult and the model.
            bgw.RunWorkerCompleted += CloseDialog;
            bgw.DoWork += LogIn;
        }

        /// <summary>
        /// Обработка события изменения пин-кода
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void pin_PasswordChanged(object sender, RoutedEventArgs e)
        {
            var passbox = sender as PasswordBox;
            SessionDataManagerFacade.setAuthCertPin(passbox.Password);
        }

        /// <summary>
        /// Вход в систему
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            var model = this.DataContext as LoginViewModel;
            // IsLoading blocks a second click from calling RunWorkerAsync while the worker is
            // busy, which would throw.
            if (!model.IsLoading)
            {
                // IsLoading goes back to false only in CloseDialog, after the worker finishes,
                // whether or not sign-in succeeded.
                model.IsLoading = true;

                // удаление всех ранних сормированных клиентов
                SessionDataManagerFacade.clearServices();

                // задание необходимых данных по сессии клиента
                SessionDataManagerFacade.setUserPassword(this.password.Password);
               
                // запуск загрузки фоновой работы
                bgw.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Создание сессии пользователя в фоновом потоке
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        private void LogIn(object sender, DoWorkEventArgs args)
        {
            // создание сессии пользователя
            SessionDataManagerFacade.setSessionId("");
            // Runs on the worker thread; the result is kept in flag and read in CloseDialog after
            // the worker completes.
            flag = SessionServiceOperationsFacade.StartSession();
        }

        private void CloseDialog(object sender, RunWorkerCompletedEventArgs args)
        {
            // пользователь вошел
            if (flag)
            {
                // The dialog closes only on success; on failure it stays open for another try.
                this.DialogResult = true;
            }

            var model = this.DataContext as LoginViewModel;
            model.IsLoading = false;
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {

        }
    }
}
