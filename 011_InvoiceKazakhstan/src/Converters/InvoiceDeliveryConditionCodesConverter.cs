/*
 * Builds the list of delivery condition choices. The list starts with a blank entry, followed by
 * the display string for each code, taken from InvoiceDeliveryConditionCodeConverter.Convert. The
 * code array here must match that converter's cases, or the missing entries come out as empty
 * strings.
 */
namespace InvoiceKazakhstan.Converters
{
    using System;
	using System.Collections.Generic;
	using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;
    using InvoiceKazakhstan.InvoiceService;


    public class InvoiceDeliveryConditionCodesConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			var conditionCodes = new List<string>();
			conditionCodes.Add("");
			// With null input only the blank entry is returned: one item instead of seventeen.
			if (value != null)
			{
				var codesFromService = new string[] { "CFR", "CIF", "CIP", "CPT", "DAF", "DAP", "DAT", "DDP", "DDU", "DEQ", "DES", "EXW", "FAS", "FCA", "FOB", "XXX" };

				for (int i = 0; i < codesFromService.Length; i++)
				{
					conditionCodes.Add((new InvoiceDeliveryConditionCodeConverter().Convert(codesFromService[i], typeof(string), null, null)).ToString());
				}
			}

			return conditionCodes.ToArray();
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Returns the fixed code array regardless of the edited value.
			string[] conditionCode = new string[] { "CFR", "CIF", "CIP", "CPT", "DAF", "DAP", "DAT", "DDP", "DDU", "DEQ", "DES", "EXW", "FAS", "FCA", "FOB", "XXX" };
			return conditionCode;
		}
	}
}
