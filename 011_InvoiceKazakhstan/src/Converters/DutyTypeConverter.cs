/*
 * Translates a single customs duty type enum value to a Russian label and back. Both switches hold
 * the same four pairs, so each label round-trips to its member.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;


    public class DutyTypeConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;

			// Null input gives an empty string instead of throwing. A member with no case also
			// gives an empty string.
			if (value != null)
			{
				switch ((eCustomsDutyType)value)
				{
					case eCustomsDutyType.CCT:
						result = "ЕТТ";
						break;
					case eCustomsDutyType.WTO:
						result = "ВТО";
						break;
					case eCustomsDutyType.EAEU:
						result = "ЕАЭС";
						break;
					case eCustomsDutyType.NOT_INSTALLED:
						result = "Не установлено";
						break;
				}
			}

			return result;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			object result = null;

			// This direction calls ToString, so unlike Convert it needs a non-null value. Text
			// with no matching label returns null.
			switch (value.ToString())
			{
				case "ЕТТ":
					result = eCustomsDutyType.CCT;
					break;
				case "ВТО":
					result = eCustomsDutyType.WTO;
					break;
				case "ЕАЭС":
					result = eCustomsDutyType.EAEU;
					break;
				case "Не установлено":
					result = eCustomsDutyType.NOT_INSTALLED;
					break;
            }

			return result;
		}
	}
}
