/*
 * Converts numeric transport type codes to labels that repeat the code before a Russian
 * description, and converts those labels back to a long code. Convert works on the value's text,
 * so it accepts both numbers and numeric strings. ConvertBack returns 0 for unknown text, and
 * Convert turns 0 back into an empty string.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;


	public class InvoiceTransportTypeConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// Null or empty input gives an empty string. Non-numeric text makes long.Parse throw.
			// A number with no case, such as 60, also gives an empty string.
			if (value != null && !string.IsNullOrEmpty(value.ToString()))
			{
				long v = long.Parse(value.ToString());
				switch (v)
				{
					case 10: result = "10 - Морской/речной транспорт"; break;
					case 20: result = "20 - Железнодорожный транспорт"; break;
					case 30: result = "30 - Автодорожный транспорт, за исключением транспортных средств, указанных под кодами 31, 32"; break;
					case 31: result = "31 - Состав транспортных средств (тягач с полуприцепом или прицепом)"; break;
					case 32: result = "32 - Состав транспортных средств (тягач с прицепом (-ами) и полуприцепом (-ами)"; break;
					case 40: result = "40 - Воздушный транспорт"; break;
					case 50: result = "50 - Почтовое отправление"; break;
					case 71: result = "71 - Трубопроводный транспорт"; break;
					case 72: result = "72 - Линии электропередачи"; break;
					case 80: result = "80 - Внутренний водный транспорт"; break;
					case 90: result = "90 - Транспортное средство, перемещающееся в качестве товара своим ходом"; break;
					case 99: result = "99 - Прочие"; break;
				}
			}

			return result;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			long v = 0;
			// Only an exact label matches, and null input throws on ToString. Any other text,
			// including an empty string, leaves v at 0; Convert then shows 0 as blank because 0
			// has no case.
			switch (value.ToString())
			{
				case "10 - Морской/речной транспорт": v = 10; break;
				case "20 - Железнодорожный транспорт": v = 20; break;
				case "30 - Автодорожный транспорт, за исключением транспортных средств, указанных под кодами 31, 32": v = 30; break;
				case "31 - Состав транспортных средств (тягач с полуприцепом или прицепом)": v = 31; break;
				case "32 - Состав транспортных средств (тягач с прицепом (-ами) и полуприцепом (-ами)": v = 32; break;
				case "40 - Воздушный транспорт": v = 40; break;
				case "50 - Почтовое отправление": v = 50; break;
				case "71 - Трубопроводный транспорт": v = 71; break;
				case "72 - Линии электропередачи": v = 72; break;
				case "80 - Внутренний водный транспорт": v = 80; break;
				case "90 - Транспортное средство, перемещающееся в качестве товара своим ходом": v = 90; break;
				case "99 - Прочие": v = 99; break;
			}

			return v;
		}
	}
}
