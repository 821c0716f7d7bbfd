/*
 * Turns a single write-off reason enum value into its Russian display label for WPF bindings, and
 * turns such a label back into the enum value. Convert and ConvertBack each hold their own
 * hand-written table, so a label added or edited in one switch must be matched in the other for a
 * value to survive a round trip through the binding. No state is kept between calls.
 */
using System;
using System.Globalization;
using System.Windows.Data;
namespace InvoiceKazakhstan.Converters
{
    public class WriteOffReasonConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Starting from an empty string means a null value displays as blank instead of
            // failing.
            string result = "";
            if (value != null)
            {
                // The cast expects a boxed uFormWriteOffType, so the binding source must supply
                // that enum and not a label or another type.
                var reason = (ENUMs.uFormWriteOffType)value;
                switch (reason)
                {
                    case ENUMs.uFormWriteOffType.NO_REQUIREMENTS_FOR_SNT: result = "Отсутствует требование по оформлению следующего СНТ"; break;
                    case ENUMs.uFormWriteOffType.SOLD_IN_RETAIL_OR_COUPONS: result = "Реализовано в розничной торговле по чекам ККМ"; break;
                    case ENUMs.uFormWriteOffType.MANUFACTURE: result = "Производство"; break;
                    case ENUMs.uFormWriteOffType.SERVICE: result = "Услуга, работа"; break;
                    // The CONVERSION label here is shorter than the one WriteOffReasonsConverter
                    // produces, and ConvertBack accepts both.
                    case ENUMs.uFormWriteOffType.CONVERSION: result = "Переработка давальческого сырья"; break;
                    case ENUMs.uFormWriteOffType.MEDICAL_NEEDS: result = "Медицинские нужды"; break;
                    case ENUMs.uFormWriteOffType.TECHNICAL_NEEDS: result = "Технические нужды"; break;
                    case ENUMs.uFormWriteOffType.NATURAL_DECREASE_IN_NORM: result = "Естественная убыль в пределах норм"; break;
                    case ENUMs.uFormWriteOffType.NATURAL_DECREASE_OVER_NORM: result = "Естественная убыль сверх норм"; break;
                    case ENUMs.uFormWriteOffType.SOCIAL_PACKAGE: result = "Гарантированный социальный пакет"; break;
                    case ENUMs.uFormWriteOffType.DAMAGE: result = "Порча"; break;
                    case ENUMs.uFormWriteOffType.RECYCLING: result = "Утилизация"; break;
                    case ENUMs.uFormWriteOffType.RECLAMATION: result = "Рекламация"; break;
                    case ENUMs.uFormWriteOffType.LOSS: result = "Потеря"; break;
                    case ENUMs.uFormWriteOffType.THEFT: result = "Хищение"; break;
                    case ENUMs.uFormWriteOffType.WRITE_OFF_BY_GUILTY: result = "Обращение на виновное лицо"; break;
                    case ENUMs.uFormWriteOffType.ACCOUNTING_FIXED_ASSETS: result = "Учет ОС/ФА"; break;
                    case ENUMs.uFormWriteOffType.COUPONS_OR_CARDS_PAYMENTS: result = "Реализовано по талонам или картам по всем видам оплат"; break;
                    case ENUMs.uFormWriteOffType.OTHER: result = "Прочие"; break;
                    case ENUMs.uFormWriteOffType.MISTAKE: result = "Ошибка ввода на ВС"; break;
                    case ENUMs.uFormWriteOffType.IS_NOT_VSTORE: result = "Товар с данным кодом ТНВЭД не подлежит ведению в модуле \"Виртуальный склад\""; break;
                    // A member with no case keeps the empty string, so the UI shows nothing for
                    // it. One example is a value cast from an undefined number.
                    default: break;
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Stays null when the text matches no label, so unknown or edited text converts back
            // to null and not to some default enum member.
            object val = null;

            // Matching is exact and case-sensitive on value.ToString(), so value must not be null.
            // Any extra spaces or changed wording miss every case.
            switch (value.ToString())
            {
                case "Производство": val = ENUMs.uFormWriteOffType.MANUFACTURE; break;
                case "Порча": val = ENUMs.uFormWriteOffType.DAMAGE; break;
                case "Утилизация": val = ENUMs.uFormWriteOffType.RECYCLING; break;
                case "Рекламация": val = ENUMs.uFormWriteOffType.RECLAMATION; break;
                case "Потеря": val = ENUMs.uFormWriteOffType.LOSS; break;
                case "Прочие": val = ENUMs.uFormWriteOffType.OTHER; break;
                case "Товар с данным кодом ТНВЭД не подлежит ведению в модуле \"Виртуальный склад\"": val = ENUMs.uFormWriteOffType.IS_NOT_VSTORE; break;
                // Two labels lead to CONVERSION. This one is what WriteOffReasonsConverter emits
                // for list items, and the one further down is what Convert above emits, so text
                // from either converter maps back.
                case "Списание на переработку давальческого сырья": val = ENUMs.uFormWriteOffType.CONVERSION; break;

                // From here the cases match Convert's labels, so each label Convert produces maps
                // back to the member it came from. For example, "Хищение" from THEFT returns
                // THEFT.
                case "Отсутствует требование по оформлению следующего СНТ": val = ENUMs.uFormWriteOffType.NO_REQUIREMENTS_FOR_SNT; break;
                case "Реализовано в розничной торговле по чекам ККМ": val = ENUMs.uFormWriteOffType.SOLD_IN_RETAIL_OR_COUPONS; break;
                case "Услуга, работа": val = ENUMs.uFormWriteOffType.SERVICE; break;
                case "Переработка давальческого сырья": val = ENUMs.uFormWriteOffType.CONVERSION; break;
                case "Медицинские нужды": val = ENUMs.uFormWriteOffType.MEDICAL_NEEDS; break;
                case "Технические нужды": val = ENUMs.uFormWriteOffType.TECHNICAL_NEEDS; break;
                case "Естественная убыль в пределах норм": val = ENUMs.uFormWriteOffType.NATURAL_DECREASE_IN_NORM; break;
                case "Естественная убыль сверх норм": val = ENUMs.uFormWriteOffType.NATURAL_DECREASE_OVER_NORM; break;
                case "Гарантированный социальный пакет": val = ENUMs.uFormWriteOffType.SOCIAL_PACKAGE; break;
                case "Хищение": val = ENUMs.uFormWriteOffType.THEFT; break;
                case "Обращение на виновное лицо": val = ENUMs.uFormWriteOffType.WRITE_OFF_BY_GUILTY; break;
                case "Учет ОС/ФА": val = ENUMs.uFormWriteOffType.ACCOUNTING_FIXED_ASSETS; break;
                case "Реализовано по талонам или картам по всем видам оплат": val = ENUMs.uFormWriteOffType.COUPONS_OR_CARDS_PAYMENTS; break;
                case "Ошибка ввода на ВС": val = ENUMs.uFormWriteOffType.MISTAKE; break;
                default: break;
            }
            return val;
        }
    }
}
