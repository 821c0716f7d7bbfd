/*
 * Formats a DateTime for display as day.month.year text and parses such text back. The default
 * DateTime value stands for an empty field in both directions.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;


	public class DateToStringConverter : IValueConverter
	{
		public object Convert(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			var date = (DateTime)status;

			// The default(DateTime) value renders as an empty string, so an unset date shows
			// blank. For example, 5 March 2021 becomes "05.03.2021".
			return date != new DateTime() ? ((DateTime)status).ToString("dd.MM.yyyy") : string.Empty;
		}

		public object ConvertBack(object dateString, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Empty text maps back to the default DateTime, which Convert shows as blank. Text
			// that fails to parse returns DependencyProperty.UnsetValue, which tells the binding
			// that no value was produced.
			return !string.IsNullOrEmpty(dateString.ToString()) ? (ParseDate(dateString.ToString()) ?? System.Windows.DependencyProperty.UnsetValue) : new DateTime();
		}

		/// <summary>
		/// Splits on dots and reads day, month and year in that order. Any failure returns null: a
		/// non-numeric part, fewer than three parts, or an impossible date such as "31.02.2021"
		/// rejected by the DateTime constructor.
		/// </summary>
		private static object ParseDate(string innerText)
		{
			try
			{
				var words = new string[] { };

				words = innerText.Split('.');

				var day = int.Parse(words[0]);

				var month = int.Parse(words[1]);

				var year = int.Parse(words[2]);

				var currentDate = new DateTime(year, month, day);

				return currentDate;
			}
			catch (Exception exception)
			{
				return null;
			}
		}
	}
}
