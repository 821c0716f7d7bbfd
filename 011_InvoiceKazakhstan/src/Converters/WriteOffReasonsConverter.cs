/*
 * Turns an array of write-off reason enum values into an array of Russian display labels in input
 * order, such as the items of a list in the UI. Convert walks the array once and adds one label
 * for each recognised member. ConvertBack ignores what it is given and returns every member of the
 * enum, so the two are not inverses. The label texts match WriteOffReasonConverter except for
 * CONVERSION.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
namespace InvoiceKazakhstan.Converters
{
    public class WriteOffReasonsConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The result stays empty when value is null, so the binding gets a zero-length string
            // array rather than null.
            List<string> result = new List<string>();
            if (value != null)
            {

                // Expects exactly an array of uFormWriteOffType, so a List or any other collection
                // fails this cast.
                var reasons = (ENUMs.uFormWriteOffType[])value;
                // Order and duplicates carry through: {DAMAGE, LOSS, DAMAGE} yields {"Порча",
                // "Потеря", "Порча"}.
                foreach (var reason in reasons)
                {
                    switch (reason)
                    {
                        case ENUMs.uFormWriteOffType.MANUFACTURE: result.Add("Производство"); break;
                        case ENUMs.uFormWriteOffType.DAMAGE: result.Add("Порча"); break;
                        case ENUMs.uFormWriteOffType.RECYCLING: result.Add("Утилизация"); break;
                        case ENUMs.uFormWriteOffType.RECLAMATION: result.Add("Рекламация"); break;
                        case ENUMs.uFormWriteOffType.LOSS: result.Add("Потеря"); break;
                        case ENUMs.uFormWriteOffType.OTHER: result.Add("Прочие"); break;
                        case ENUMs.uFormWriteOffType.IS_NOT_VSTORE: result.Add("Товар с данным кодом ТНВЭД не подлежит ведению в модуле \"Виртуальный склад\""); break;
                        case ENUMs.uFormWriteOffType.CONVERSION: result.Add("Списание на переработку давальческого сырья"); break;
                        case ENUMs.uFormWriteOffType.NO_REQUIREMENTS_FOR_SNT: result.Add("Отсутствует требование по оформлению следующего СНТ"); break;
                        case ENUMs.uFormWriteOffType.SOLD_IN_RETAIL_OR_COUPONS: result.Add("Реализовано в розничной торговле по чекам ККМ"); break;
                        case ENUMs.uFormWriteOffType.SERVICE: result.Add("Услуга, работа"); break;
                        case ENUMs.uFormWriteOffType.MEDICAL_NEEDS: result.Add("Медицинские нужды"); break;
                        case ENUMs.uFormWriteOffType.TECHNICAL_NEEDS: result.Add("Технические нужды"); break;
                        case ENUMs.uFormWriteOffType.NATURAL_DECREASE_IN_NORM: result.Add("Естественная убыль в пределах норм"); break;
                        case ENUMs.uFormWriteOffType.NATURAL_DECREASE_OVER_NORM: result.Add("Естественная убыль сверх норм"); break;
                        case ENUMs.uFormWriteOffType.SOCIAL_PACKAGE: result.Add("Гарантированный социальный пакет"); break;
                        case ENUMs.uFormWriteOffType.THEFT: result.Add("Хищение"); break;
                        case ENUMs.uFormWriteOffType.WRITE_OFF_BY_GUILTY: result.Add("Обращение на виновное лицо"); break;
                        case ENUMs.uFormWriteOffType.ACCOUNTING_FIXED_ASSETS: result.Add("Учет ОС/ФА"); break;
                        case ENUMs.uFormWriteOffType.COUPONS_OR_CARDS_PAYMENTS: result.Add("Реализовано по талонам или картам по всем видам оплат"); break;
                        case ENUMs.uFormWriteOffType.MISTAKE: result.Add("Ошибка ввода на ВС"); break;
                        // A member with no case is skipped without a placeholder, so the output
                        // can be shorter than the input and its positions no longer line up with
                        // it.
                        default: continue;
                    }
                }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The incoming value is not read. Whatever the UI passes back, the source receives all
            // defined members in Enum.GetValues order, which is by underlying value.
            return (ENUMs.uFormWriteOffType[])Enum.GetValues(typeof(ENUMs.uFormWriteOffType));
        }
    }
}
