/*
 * Maps UFormStatusType from the UFormWebService namespace to Russian status labels and back.
 * Convert expects the boxed enum and returns an empty string for members without a label.
 * ConvertBack takes the label text and returns null for anything unmatched or not a string.
 * SntStatusConverter also uses the label "Черновик" for a different enum; the two do not clash
 * because each converter only knows its own type.
 */
using System;
using System.Windows.Data;
using InvoiceKazakhstan.UFormWebService;

namespace InvoiceKazakhstan.Converters
{
    public class UFormStatusConverter : IValueConverter
    {
        public object Convert(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Left empty for any UFormStatusType value outside the eight cases.
            var result = string.Empty;
            // Unboxing a null status throws NullReferenceException, and a string argument throws
            // InvalidCastException.
            switch ((UFormStatusType)status)
            {
                case UFormStatusType.CREATED:
                    result = "Создана";
                    break;
                case UFormStatusType.IN_PROCESSING:
                    result = "В обработке";
                    break;
                case UFormStatusType.PROCESSED:
                    result = "Обработана";
                    break;
                case UFormStatusType.WAIT_INSTOCK:
                    result = "Ожидает поступление товаров на склад";
                    break;
                case UFormStatusType.WAIT_DOCUMENT:
                    result = "Ожидает поступление исходного документа";
                    break;
                case UFormStatusType.CANCELED:
                    result = "Отменена";
                    break;
                case UFormStatusType.FAILED:
                    result = "Ошибочная";
                    break;
                case UFormStatusType.DRAFT:
                    result = "Черновик";
                    break;
            }
            return result;
        }

        public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Returned as null when the text matches none of the eight labels or status is not a
            // string.
            object result = null;

            switch (status as string)
            {
                case "Создана":
                    result = UFormStatusType.CREATED;
                    break;
                case "В обработке":
                    result = UFormStatusType.IN_PROCESSING;
                    break;
                case "Обработана":
                    result = UFormStatusType.PROCESSED;
                    break;
                case "Ожидает поступление товаров на склад":
                    result = UFormStatusType.WAIT_INSTOCK;
                    break;
                case "Ожидает поступление исходного документа":
                    result = UFormStatusType.WAIT_DOCUMENT;
                    break;
                case "Отменена":
                    result = UFormStatusType.CANCELED;
                    break;
                case "Ошибочная":
                    result = UFormStatusType.FAILED;
                    break;
                case "Черновик":
                    result = UFormStatusType.DRAFT;
                    break;
            }

            return result;
        }
    }
}
