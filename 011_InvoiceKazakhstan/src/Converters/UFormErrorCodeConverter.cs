/*
 * Turns an error code string into a Russian message for display. Convert compares value.ToString()
 * against a fixed list of codes, exactly and case-sensitively. When none matches, it falls back to
 * showing the raw code, so unlisted codes still appear rather than producing a blank. Null input
 * gives an empty string. ConvertBack returns whatever it receives, so it is not an inverse: a
 * displayed message goes back as the message text, not as the code.
 */
using System;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class UFormErrorCodeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Stays empty only when value is null or its text is empty; every other input is
            // replaced below, either by a message or by its own text.
            var result = string.Empty;
            if (value != null)
            {
                // value can be any object because its ToString text is what gets matched. An enum
                // whose member names equal these codes therefore maps the same way as the plain
                // string.
                switch (value.ToString())
                {
                    // Case order does not matter. Every code is a distinct constant and the
                    // compiler rejects duplicate labels, so adding a code means adding one case
                    // anywhere in this switch.
                    case "GSVS_CODE_NOT_FOUND":
                        result = "Категория ГС ВС с указанным составным кодом не найдена";
                        break;
                    case "GSVS_IS_NOT_UNIQUE":
                        result = "Указанная категория ГС ВС не имеет признака уникальности";
                        break;
                    case "INCORRECT_PRODUCT_SUM":
                        result = "Некорректная сумма продукта";
                        break;
                    case "INCORRECT_TOTAL_SUM":
                        result = "Некорректная общая сумма";
                        break;
                    case "INVALID_CAN_EXPORT":
                        result = "Некорректный признак экспортируемости";
                        break;
                    case "INVALID_COUNTRY_CODE":
                        result = "Некорректный код страны";
                        break;
                    case "INVALID_MEASURE_UNIT_CODE":
                        result = "Некорректный код единицы измерения";
                        break;
                    case "NOT_MATCH_SOURCE_PRODUCT":
                        result = "Продукт не соответствует исходному";
                        break;
                    case "NOT_UNIQUE_NUMBER_AND_DATE":
                        result = "Документ с таким номером и датой уже зарегистрирован в Системе";
                        break;
                    case "PRODUCT_DEFICIENCY":
                        result = "Недостаточно продуктов на Складе";
                        break;
                    case "SENDER_AND_RECIPIENT_STORES_HAS_DIFFERENT_TIN":
                        result = "Склад-отправитель и склад-получатель должны принадлежать одному НП";
                        break;
                    case "TAXPAYER_IS_BLOCKED":
                        result = "Налогоплательщик заблокирован";
                        break;
                    case "TAXPAYER_IS_FAKE":
                        result = "Налогоплательщик является лжепредприятием";
                        break;
                    case "TAXPAYER_STORE_NOT_FOUND":
                        result = "Склад налогоплательщика не найден";
                        break;
                    case "TAXPAYER_TIN_ABSENT_IN_DICTIONARY":
                        result = "ИИН/БИН Налогоплательщика не найден в справочнике";
                        break;
                    case "TNVED_CODE_DOES_NOT_MATCH_GSVS":
                        result = "Код ТН ВЭД не соответствует составному коду ГС ВС";
                        break;
                    case "TNVED_CODE_INCONSISTENT":
                        result = "Код товара (ТН ВЭД ЕАЭС) не соответствует признаку происхождения ТРУ";
                        break;
                    case "TNVED_CODE_INCORRECT":
                        result = "Некорректный код ТН ВЭД";
                        break;
                    case "TNVED_CODE_NOT_FOUND":
                        result = "Код товара (ТН ВЭД ЕАЭС) не найден в справочнике";
                        break;
                    // UNEXPECTED_ERROR has its own message here. Codes absent from the switch do
                    // not reach this case; they fall through to the raw-code fallback instead.
                    case "UNEXPECTED_ERROR":
                        result = "Непредвиденная ошибка";
                        break;
                    case "UNIQUE_PRODUCT_REQUIRES_ONE_IN_QUANTITY":
                        result = "Уникальный продукт должен быть единичным в количестве (объеме)";
                        break;
                    // Codes are matched in full, so STORE_CREATE_USER_TIN_NULL and
                    // STORE_EDIT_USER_TIN_NULL stay distinct despite the shared suffix.
                    case "STORE_CREATE_USER_TIN_NULL":
                        result = "Не указан ИИН/БИН предприятия для которого создается склад";
                        break;
                    case "STORE_EDIT_USER_TIN_NULL":
                        result = "Не указан ИИН/БИН предприятия для которого редактируется склад";
                        break;
                    case "PARENT_TAXPAYER_STORE_NOT_FOUND":
                        result = "Родительский склад с указанным идентификатором не найден";
                        break;
                    case "PARENT_TAXPAYER_STORE_IS_CHILD":
                        result = "Родительский склад должен быть верхнего уровня";
                        break;
                    case "USER_IS_NOT_ALLOWED_TO_EDIT_STORE":
                        result = "Нельзя редактировать склад не относящийся к вашему предприятию";
                        break;
                    case "USER_IS_NOT_ALLOWED_TO_EDIT_PARENT_STORE":
                        result = "В качестве родительского, нельзя выбирать склад, не относящийся к вашему предприятию";
                        break;
                    case "PRODUCT_EAEC_EXPORT_FORBIDDEN":
                        result = "Товар является условно выпущенным и подлежит реализации только на территории Республики Казахстан";
                        break;
                    case "SENDER_AND_RECIPIENT_DO_NOT_HAVE_RELATION":
                        result = "Внутреннее перемещение возможно только между головным и структурным подразделением или между структурными подразделениями";
                        break;
                    case "SEND_FROM_POSTING_GOODS_STORE_FORBIDDEN":
                        result = "Перемещать товар со склада «Нераспределенные товары» запрещено";
                        break;
                    case "SEND_TO_POSTING_GOODS_STORE_FORBIDDEN":
                        result = "Приходовать товар на склад «Нераспределенные товары» запрещено";
                        break;
                    case "GSVS_IS_NOT_USE_IN_VS":
                        result = "Данный товар не подлежит ведению на ВС";
                        break;
                    case "IMPORT_DOC_DATE_AFTER_USE_IN_VS_DATE":
                        result = "Документ с указанным номером был зарегистрирован после внедрения Виртуального склада. Внести остатки невозможно";
                        break;
                    case "UNIQUE_PRODUCT_REQUIRES_PHYSICAL_LABEL":
                        result = "Для уникального товара необходимо указать физическую метку";
                        break;
                    case "MUST_NOT_MATCH_SOURCE_PRODUCT":
                        result = "Значение поля не должно совпадать с исходным товаром";
                        break;
                    case "INCORRECT_SOURCE_TOTAL_SUM":
                        result = "Некорректная общая сумма исходных товаров";
                        break;
                    case "GSVS_CODE_INVALID_FORMAT":
                        result = "Некорректный формат составного кода ГСВС для отслеживаемых по Виртуальному складу категорий";
                        break;
                    case "TNVED_CODE_DOES_NOT_EXISTS_IN_GSVS":
                        result = "Код ТН ВЭД не зарегистрирован в ГС ВС";
                        break;
                    case "STORE_IS_NOT_INHERITED":
                        result = "Склад не имеет признака Наследуемости";
                        break;
                    case "UFORM_NOT_FOUND":
                        result = "Указанная Форма не найдена";
                        break;
                    case "UFORM_SENDER_NOT_VALID":
                        result = "ИИН/БИН поставщика в форме указан неверно";
                        break;
                    case "UPLOAD_REORGANIZATION_FROM_API_IS_NOT_ALLOWED":
                        result = "Создание Формы с типом Реаорганизация через АПИ запрещено";
                        break;
                    // The escaped quotes put literal double quotes around the two form names
                    // inside the message.
                    case "BALANCE_CORRECTION_CAN_PASS_ONLY_FROM_BALANCE":
                        result = "Форму \"Корректировка остатков\" можно вводить только по товарам, введенным Вами по Форме \"Остатки\"";
                        break;
                }
            }

            // Worked example: for "UNEXPECTED_ERROR" the switch already set result, so this step
            // is skipped. For "SOME_NEW_CODE" nothing matched, result is still empty, and the text
            // "SOME_NEW_CODE" is returned as is. The null check keeps a null value returning an
            // empty string.
            if (string.IsNullOrEmpty(result) && value != null) {
                result = value.ToString();
            }

            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // No reverse lookup exists; the value passes through untouched, so a two-way binding
            // writes the message text back to the source.
            return value;
        }
    }
}
