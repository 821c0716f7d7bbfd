/*
 * Maps the SntStatus enum from the SntWebService namespace to Russian status labels for display,
 * and maps those labels back. Convert casts its argument straight to SntStatus, so it expects the
 * boxed enum rather than a name string. For a member without a label it returns an empty string.
 * ConvertBack reads its argument with "as string", so any non-string or unknown text gives null
 * instead of an exception. Each of the twelve members has a label distinct from the rest, which
 * lets ConvertBack recover exactly one member per label.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.SntWebService;


namespace InvoiceKazakhstan.Converters
{
    public class SntStatusConverter : IValueConverter
    {
        public object Convert(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Stays empty for a status not listed in the switch.
            var result = string.Empty;
            // Unboxing requires a SntStatus or a boxed value of its underlying type. A null
            // argument throws NullReferenceException, and a string throws InvalidCastException.
            switch ((SntStatus) status)
            {
                case SntStatus.DRAFT:
                    result = "Черновик";
                    break;
                case SntStatus.NOT_VIEWED:
                    result = "Не просмотрен";
                    break;
                case SntStatus.DELIVERED:
                    result = "Доставленный";
                    break;
                case SntStatus.CREATED:
                    result = "Созданный";
                    break;
                case SntStatus.IMPORTED:
                    result = "Черновик импортирован";
                    break;
                case SntStatus.FAILED:
                    result = "Ошибочный";
                    break;
                case SntStatus.CONFIRMED:
                    result = "Подтвержден";
                    break;
                case SntStatus.DECLINED:
                    result = "Отклонен";
                    break;
                case SntStatus.CONFIRMED_BY_OGD:
                    result = "Подтвержден инспектором ОГД";
                    break;
                case SntStatus.DECLINED_BY_OGD:
                    result = "Отклонен инспектором ОГД";
                    break;
                case SntStatus.CANCELED:
                    result = "Аннулирован";
                    break;
                case SntStatus.REVOKED:
                    result = "Отозван";
                    break;
            }
            return result;
        }

        public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Returned unchanged when no label matches, including when status is null or not a
            // string.
            object result = null;

            // Matching is exact, so "Черновик" and "Черновик импортирован" never collide even
            // though one begins with the other; the longer text only ever yields IMPORTED.
            switch (status as string)
            {
                case "Черновик":
                    result = SntStatus.DRAFT;
                    break;
                case "Не просмотрен":
                    result = SntStatus.NOT_VIEWED;
                    break;
                case "Доставленный":
                    result = SntStatus.DELIVERED;
                    break;
                case "Созданный":
                    result = SntStatus.CREATED;
                    break;
                case "Черновик импортирован":
                    result = SntStatus.IMPORTED;
                    break;
                case "Ошибочный":
                    result = SntStatus.FAILED;
                    break;
                case "Подтвержден":
                    result = SntStatus.CONFIRMED;
                    break;
                case "Отклонен":
                    result = SntStatus.DECLINED;
                    break;
                case "Подтвержден инспектором ОГД":
                    result = SntStatus.CONFIRMED_BY_OGD;
                    break;
                case "Отклонен инспектором ОГД":
                    result = SntStatus.DECLINED_BY_OGD;
                    break;
                case "Аннулирован":
                    result = SntStatus.CANCELED;
                    break;
                case "Отозван":
                    result = SntStatus.REVOKED;
                    break;
            }

            return result;
        }
    }
}
