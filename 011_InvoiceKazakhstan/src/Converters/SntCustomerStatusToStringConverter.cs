/*
 * Translates SntCustomerTypeV1 values to Russian labels and back. Convert parses the value's text
 * as an enum name, so it accepts the enum itself or a string holding a member name. Any failure
 * there produces an empty string instead of an exception. ConvertBack holds the reverse table, so
 * a label changed in one switch needs the same change in the other for round trips to work.
 */
namespace InvoiceKazakhstan.Converters
{
    using System;
	using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;
    
	public class SntCustomerStatusToStringConverter : IValueConverter
	{
		public object Convert(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			try
            {
				// Enum.Parse here is case sensitive and also accepts numeric text, which can yield
				// a value that has no case below. On null input ToString throws, and the catch
				// absorbs that exception like any parse failure.
				var customerStatus = (SntCustomerTypeV1)Enum.Parse(typeof(SntCustomerTypeV1), status.ToString());

				switch (customerStatus)
				{
					case SntCustomerTypeV1.LAWYER:
						result = "Адвокат";
						break;
					case SntCustomerTypeV1.NOTARY:
						result = "Нотариус";
						break;
					case SntCustomerTypeV1.MEDIATOR:
						result = "Медиатор";
						break;
					case SntCustomerTypeV1.BAILIFF:
						result = "Частный судебный исполнитель";
						break;

					case SntCustomerTypeV1.INDIVIDUAL:
						result = "Физическое лицо";
						break;
					case SntCustomerTypeV1.RETAIL:
						result = "Розничная реализация";
						break;
					case SntCustomerTypeV1.RETAILER:
						result = "Розничный реализатор";
						break;
					case SntCustomerTypeV1.PHARMACEUTIC_PRODUCER:
						result = "Фармацевтический производитель";
						break;
					case SntCustomerTypeV1.LESSEE:
						result = "Лизингополучатель";
						break;
					case SntCustomerTypeV1.LESSOR:
						result = "Лизингодатель";
						break;
					case SntCustomerTypeV1.PRINCIPAL:
						result = "Доверитель";
						break;
					case SntCustomerTypeV1.COMITENT:
						result = "Комитент";
						break;
					case SntCustomerTypeV1.BROKER:
						result = "Комиссионер";
						break;
					case SntCustomerTypeV1.SHARING_AGREEMENT_PARTICIPANT:
						result = "Участник СРП или сделки, заключенной в рамках СРП";
						break;
					case SntCustomerTypeV1.JOINT_ACTIVITY_PARTICIPANT:
						result = "Участник договора о совместной деятельности";
						break;
				}
			}
			catch (Exception exception)
			{ }

			// Still empty when parsing failed or when the parsed value matched no case.
			return result;
		}

		public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{	
			object result = null;
            
            // Only string input is mapped. Unknown labels and non-string values return null, and
            // so does the empty string that Convert returns on failure.
            if (status is string)
			{
				switch (status as string)
				{
					case "Адвокат":
						result = SntCustomerTypeV1.LAWYER;
						break;
					case "Нотариус":
						result = SntCustomerTypeV1.NOTARY;
						break;
					case "Медиатор":
						result = SntCustomerTypeV1.MEDIATOR;
						break;
					case "Частный судебный исполнитель":
						result = SntCustomerTypeV1.BAILIFF;
						break;


					case "Физическое лицо":
						result = SntCustomerTypeV1.INDIVIDUAL;
						break;
					case "Розничная реализация":
						result = SntCustomerTypeV1.RETAIL;
						break;
					case "Розничный реализатор":
						result = SntCustomerTypeV1.RETAILER;
						break;
					case "Фармацевтический производитель":
						result = SntCustomerTypeV1.PHARMACEUTIC_PRODUCER;
						break;
					case "Лизингополучатель":
						result = SntCustomerTypeV1.LESSEE;
						break;
					case "Лизингодатель":
						result = SntCustomerTypeV1.LESSOR;
						break;
					case "Доверитель":
						result = SntCustomerTypeV1.PRINCIPAL;
						break;
					case "Комитент":
						result = SntCustomerTypeV1.COMITENT;
						break;
					case "Комиссионер":
						result = SntCustomerTypeV1.BROKER;
						break;
					case "Участник СРП или сделки, заключенной в рамках СРП":
						result = SntCustomerTypeV1.SHARING_AGREEMENT_PARTICIPANT;
						break;
					case "Участник договора о совместной деятельности":
						result = SntCustomerTypeV1.JOINT_ACTIVITY_PARTICIPANT;
						break;
				}
			}
            
            return result;
		}  
	}
}
