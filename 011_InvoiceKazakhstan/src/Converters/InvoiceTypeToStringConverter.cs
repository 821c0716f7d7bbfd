/*
 * Shows invoice types as Russian labels and reads them back. Convert casts its input to
 * ENUMs.InvoiceType. ConvertBack returns members of InvoiceService.InvoiceType instead, so the two
 * directions produce different enum types with the same member names.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
	using InvoiceKazakhstan.ENUMs;
    using InvoiceKazakhstan.InvoiceService;


    public class InvoiceTypeToStringConverter : IValueConverter
	{
		public object Convert(object type, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// Throws on null or a foreign type. A member with no case yields an empty string.
			switch ((ENUMs.InvoiceType)type)
			{
				case ENUMs.InvoiceType.ORDINARY_INVOICE:
					result = "Обычный";
					break;
				case ENUMs.InvoiceType.FIXED_INVOICE:
					result = "Исправленный";
					break;
				case ENUMs.InvoiceType.ADDITIONAL_INVOICE:
					result = "Дополнительный";
					break;
			}

			return result;
		}

		public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{	
			object result = null;
            
            // Non-string input or an unknown label yields null.
            if (status is string)
			{
				switch (status as string)
				{
					case "Обычный":
						result = InvoiceService.InvoiceType.ORDINARY_INVOICE;
						break;
					case "Исправленный":
						result = InvoiceService.InvoiceType.FIXED_INVOICE;
						break;
					case "Дополнительный":
						result = InvoiceService.InvoiceType.ADDITIONAL_INVOICE;
						break;
				}
			}
            
            return result;
		}
	}
}
