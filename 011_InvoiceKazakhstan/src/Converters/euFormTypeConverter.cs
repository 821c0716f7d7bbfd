/*
 * Maps euFormType values to Russian display names and maps those names back to the enum. Convert
 * casts its input directly, so it expects an euFormType and throws on null or on any other type.
 * Members without a case show as an empty string. ConvertBack reacts only to strings and returns
 * null for anything it does not recognise, including the empty string Convert can produce. Both
 * switches list the same thirteen pairs, so a name must be changed in both places for a value to
 * keep round-tripping.
 */
namespace InvoiceKazakhstan.Converters
{
    using System;
    using System.Windows.Data;
    using InvoiceKazakhstan.ENUMs;
    
    public class euFormTypeConverter : IValueConverter
    {
        public object Convert(object type, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var result = string.Empty;
            
            // Unboxing null to the enum throws here before any case is tried.
            switch ((euFormType)type)
            {
                case euFormType.ESF:
                    result = "ЭСФ";
                    break;
                case euFormType.KKM:
                    result = "Чек ККМ";
                    break;
                // Some names put an abbreviation before a dash and a description, and ConvertBack
                // must receive the whole string to match.
                case euFormType.DT:
                    result = "ДТ - Декларация на товары";
                    break;
                case euFormType.FNO:
                    result = "ФНО 328.00 - Форма налоговой отчетности";
                    break;
                case euFormType.MANUFACTURE:
                    result = "Форма Производства";
                    break;
                case euFormType.BALANCE:
                    result = "Форма ввода Остатков";
                    break;
                case euFormType.MOVEMENT:
                    result = "Форма Внутреннего перемещения";
                    break;
                case euFormType.WRITE_OFF:
                    result = "Форма Списания";
                    break;
                case euFormType.BALANCE_CORRECTION:
                    result = "Форма Корректировки остатков";
                    break;
                case euFormType.DETAILING:
                    result = "Форма Детализации";
                    break;
                case euFormType.PHYSICAL_LABEL:
                    result = "Форма Ввода физических меток";
                    break;
                case euFormType.REORGANIZATION:
                    result = "Форма Реорганизации";
                    break;
                case euFormType.IMPORT_DETAILING:
                    result = "Форма Детализации Импорта";
                    break;
            }
            
            return result;
        }
        
        public object ConvertBack(object status, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            object result = null;
            
            // Matching is exact and case sensitive. A name in different letter case, or with extra
            // spaces, falls through to null.
            if (status is string)
            {
                switch (status as string)
                {
                    case "ЭСФ":
                        result = euFormType.ESF;
                        break;
                    case "Чек ККМ":
                        result = euFormType.KKM;
                        break;
                    case "ДТ - Декларация на товары":
                        result = euFormType.DT;
                        break;
                    case "ФНО 328.00 - Форма налоговой отчетности":
                        result = euFormType.FNO;
                        break;
                    case "Форма Производства":
                        result = euFormType.MANUFACTURE;
                        break;
                    case "Форма ввода Остатков":
                        result = euFormType.BALANCE;
                        break;
                    case "Форма Внутреннего перемещения":
                        result = euFormType.MOVEMENT;
                        break;
                    case "Форма Списания":
                        result = euFormType.WRITE_OFF;
                        break;
                    case "Форма Корректировки остатков":
                        result = euFormType.BALANCE_CORRECTION;
                        break;
                    case "Форма Детализации":
                        result = euFormType.DETAILING;
                        break;
                    case "Форма Ввода физических меток":
                        result = euFormType.PHYSICAL_LABEL;
                        break;
                    case "Форма Реорганизации":
                        result = euFormType.REORGANIZATION;
                        break;
                    case "Форма Детализации Импорта":
                        result = euFormType.IMPORT_DETAILING;
                        break;
                }
            }
            
            // Null here means the text matched none of the thirteen names.
            return result;
        }
    }
}
