using System.Globalization;
using System.Windows;
using SelnoLor.Helper;

namespace SelnoLor.Views
{
    /// <summary>Asks for one value: any text, or, when isNumber, a number as the manager's tasks read it.</summary>
    public partial class AskValueWindow : Window
    {
        private readonly bool isNumber;
        public string value;

        public AskValueWindow(string title, string labelText, bool isNumber)
        {
            InitializeComponent();
            Title = title;
            label.Text = labelText;
            this.isNumber = isNumber;
        }

        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            if (isNumber && !double.TryParse(valueBox.Text, NumberStyles.Float, CultureInfoHelper.SetUICulture("bg-BG"), out _))
                return;
            value = valueBox.Text;
            DialogResult = true;
        }
    }
}
