/*
 * Maps the Direction enum to Russian inbound and outbound labels and maps those labels back to the
 * enum.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
	using InvoiceKazakhstan.ENUMs;


	public class DirectionToStringConverter : IValueConverter
	{
		public object Convert(object direction, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// Casts without a null check, so null input throws here. A member other than the two
			// handled ones gives an empty string.
			Direction dir = (Direction)direction;
			switch (dir)
			{
				case Direction.INBOUND:
					result = "Входящие";
					break;
				case Direction.OUTBOUND:
					result = "Исходящие";
					break;
			}
			return result;
		}

		public object ConvertBack(object direction, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			object result = null;

			// Returns null for non-string input or for a label that matches neither case.
			if (direction is string)
			{
				switch (direction as string)
				{
					case "Входящие":
						result = Direction.INBOUND;
						break;
					case "Исходящие":
						result = Direction.OUTBOUND;
						break;
				}
			}

			return result;
		}
	}
}
