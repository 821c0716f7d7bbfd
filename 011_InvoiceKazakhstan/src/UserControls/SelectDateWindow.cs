using System;
using System.Windows;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Код для окна с выбором дат
    /// </summary>
    public partial class SelectDateWindow : Window
    {
        /// <summary>
        /// Контрол окна
        /// </summary>
        public SelectDateWindow(DateTime _operDate, DateTime _payDate)
        {
            InitializeComponent();
            // These setters write straight into the pickers, so they must run after
            // InitializeComponent.
            operDate = _operDate;
            payDate = _payDate;
        }

        /// <summary>
        /// Дата операции
        /// </summary>
        public DateTime? operDate
        {
            // Returns null if the user clears the picker, even though the constructor took
            // non-nullable dates.
            get { return datePicker1.SelectedDate; }
            set { datePicker1.SelectedDate = value; }
        }

        /// <summary>
        /// Дата платежа
        /// </summary>
        public DateTime? payDate
        {
            get { return datePicker2.SelectedDate; }
            set { datePicker2.SelectedDate = value; }
        }

        /// <summary>
        /// Согласие
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Accept_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
