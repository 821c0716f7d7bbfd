/*
 * Turns an array of customs duty types into an array of their Russian labels. Converting back
 * ignores the edited value and returns every member of the enum.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
    using System.Collections.Generic;
	using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;


    public class DutyTypesConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			List<string> newTypesArray = new List<string>();

			// Null input yields an empty array. Members without a case are skipped, so the output
			// can be shorter than the input.
			if (value != null)
            {
				var types = (eCustomsDutyType[])value;
                
                foreach (var type in types)
				{
					switch (type)
					{
						case eCustomsDutyType.CCT:
							newTypesArray.Add("ЕТТ");
							break;
						case eCustomsDutyType.WTO:
							newTypesArray.Add("ВТО");
							break;
						case eCustomsDutyType.EAEU:
							newTypesArray.Add("ЕАЭС");
							break;
						case eCustomsDutyType.NOT_INSTALLED:
							newTypesArray.Add("Не установлено");
							break;
					}
				}
            }
            
            return newTypesArray.ToArray();
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Returns all enum values whatever the input, so the source always receives the full
			// set.
			return (eCustomsDutyType[])Enum.GetValues(typeof(eCustomsDutyType));
		}
	}
}
