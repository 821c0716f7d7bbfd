/*
 * Maps the InvoiceDirection enum to the same Russian inbound and outbound labels as
 * DirectionToStringConverter, and maps them back.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;
    using InvoiceKazakhstan.InvoiceService;


    public class InvoiceDirectionToStringConverter : IValueConverter
	{
		public object Convert(object direction, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// The unboxing cast throws on null or on another type. Members without a case produce
			// an empty string.
			switch ((InvoiceDirection)direction)
			{
				case InvoiceDirection.INBOUND:
					result = "Входящие";
					break;
				case InvoiceDirection.OUTBOUND:
					result = "Исходящие";
					break;
			}

			return result;
		}

		public object ConvertBack(object direction, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{		
			object result = null;
			
			// Only string input carrying one of the two labels yields an enum value. Everything
			// else returns null.
			if (direction is string)
			{
				switch (direction as string)
				{
					case "Входящие":
						result = InvoiceDirection.INBOUND;
						break;
					case "Исходящие":
						result = InvoiceDirection.OUTBOUND;
						break;
				}
			}

			return result;
		}
	}
}
