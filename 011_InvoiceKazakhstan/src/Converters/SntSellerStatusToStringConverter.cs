/*
 * Maps seller-type statuses to Russian labels and back. Convert accepts anything whose text names
 * an SntSellerTypeV1 member, parses it, and picks a label with a switch. ConvertBack matches the
 * label text exactly and returns the enum value. Both switches cover the same fifteen members with
 * the same strings, so a label edited in one must be edited in the other.
 */
using InvoiceKazakhstan.ENUMs;
using System;
using System.Globalization;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class SntSellerStatusToStringConverter : IValueConverter
    {
        public object Convert(object status, Type targetType, object parameter, CultureInfo culture)
        {
            string statusTxt = string.Empty;
            try
            {
                // The value's text is parsed rather than cast, so the input may be the enum itself
                // or a string such as "NOTARY". Enum.Parse is case-sensitive here, so "notary"
                // throws, and so does null through ToString. A numeric string such as "3" parses
                // to the enum value 3 even when no member has that value.
                SntSellerTypeV1 sellerType = (SntSellerTypeV1)Enum.Parse(typeof(SntSellerTypeV1), status.ToString());
                // Any parsed value that is not one of the fifteen cases leaves the empty string in
                // place.
                switch (sellerType)
                {
                    case SntSellerTypeV1.LAWYER:
                        statusTxt = "Адвокат";
                        break;
                    case SntSellerTypeV1.NOTARY:
                        statusTxt = "Нотариус";
                        break;
                    case SntSellerTypeV1.MEDIATOR:
                        statusTxt = "Медиатор";
                        break;
                    case SntSellerTypeV1.BAILIFF:
                        statusTxt = "Частный судебный исполнитель";
                        break;
                    case SntSellerTypeV1.INDIVIDUAL:
                        statusTxt = "Физическое лицо";
                        break;
                    case SntSellerTypeV1.RETAIL:
                        statusTxt = "Розничная реализация";
                        break;
                    case SntSellerTypeV1.RETAILER:
                        statusTxt = "Розничный реализатор";
                        break;
                    case SntSellerTypeV1.PHARMACEUTIC_PRODUCER:
                        statusTxt = "Фармацевтический производитель";
                        break;
                    case SntSellerTypeV1.LESSEE:
                        statusTxt = "Лизингополучатель";
                        break;
                    case SntSellerTypeV1.LESSOR:
                        statusTxt = "Лизингодатель";
                        break;
                    case SntSellerTypeV1.PRINCIPAL:
                        statusTxt = "Доверитель";
                        break;
                    case SntSellerTypeV1.COMITENT:
                        statusTxt = "Комитент";
                        break;
                    case SntSellerTypeV1.BROKER:
                        statusTxt = "Комиссионер";
                        break;
                    // This label must equal the ConvertBack case character for character, commas
                    // and abbreviation included, or a selected label will not convert back.
                    case SntSellerTypeV1.SHARING_AGREEMENT_PARTICIPANT:
                        statusTxt = "Участник СРП или сделки, заключенной в рамках СРП";
                        break;
                    case SntSellerTypeV1.JOINT_ACTIVITY_PARTICIPANT:
                        statusTxt = "Участник договора о совместной деятельности";
                        break;
                }
            }
            catch (Exception)
            {
            }
            // The catch above swallows every failure during parsing. So null, unknown or wrongly
            // cased input returns an empty string instead of raising an exception.
            return statusTxt;
        }

        public object ConvertBack(object status, Type targetType, object parameter, CultureInfo culture)
        {
            object item = null;
            // The as cast gives null for non-string input. Null or unmatched text returns null,
            // not a default enum value, so the bound target must accept null.
            switch (status as string)
            {
                case "Адвокат":
                    item = SntSellerTypeV1.LAWYER;
                    break;
                case "Нотариус":
                    item = SntSellerTypeV1.NOTARY;
                    break;
                case "Медиатор":
                    item = SntSellerTypeV1.MEDIATOR;
                    break;
                case "Частный судебный исполнитель":
                    item = SntSellerTypeV1.BAILIFF;
                    break;
                case "Физическое лицо":
                    item = SntSellerTypeV1.INDIVIDUAL;
                    break;
                case "Розничная реализация":
                    item = SntSellerTypeV1.RETAIL;
                    break;
                case "Розничный реализатор":
                    item = SntSellerTypeV1.RETAILER;
                    break;
                case "Фармацевтический производитель":
                    item = SntSellerTypeV1.PHARMACEUTIC_PRODUCER;
                    break;
                case "Лизингополучатель":
                    item = SntSellerTypeV1.LESSEE;
                    break;
                case "Лизингодатель":
                    item = SntSellerTypeV1.LESSOR;
                    break;
                case "Доверитель":
                    item = SntSellerTypeV1.PRINCIPAL;
                    break;
                case "Комитент":
                    item = SntSellerTypeV1.COMITENT;
                    break;
                case "Комиссионер":
                    item = SntSellerTypeV1.BROKER;
                    break;
                case "Участник СРП или сделки, заключенной в рамках СРП":
                    item = SntSellerTypeV1.SHARING_AGREEMENT_PARTICIPANT;
                    break;
                case "Участник договора о совместной деятельности":
                    item = SntSellerTypeV1.JOINT_ACTIVITY_PARTICIPANT;
                    break;
            }
            return item;
        }
    }
}
