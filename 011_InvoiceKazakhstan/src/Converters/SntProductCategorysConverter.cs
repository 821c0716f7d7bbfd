/*
 * Turns an array of SntProductCategory values into an array of Russian labels, and in reverse
 * hands back every category the enum defines. Convert keeps the input order and emits one label
 * per recognised member. The labels are the same texts SntProductCategoryConverter uses, so each
 * one produced here is also accepted by that converter's ConvertBack.
 */
using System;
using System.Collections.Generic;
using System.Windows.Data;
using InvoiceKazakhstan.ENUMs;


namespace InvoiceKazakhstan.Converters
{
    public class SntProductCategorysConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null input yields an empty array, not null.
            var result = new List<string>();
            if (value != null)
            {
                // The cast requires a SntProductCategory[]; any other type throws
                // InvalidCastException. A value outside the ten listed members adds nothing, so
                // the output can be shorter than the input.
                foreach (SntProductCategory val in (SntProductCategory[])value)
                    switch (val)
                    {
                        case SntProductCategory.GENERAL:
                            result.Add("Общая");
                            break;
                        case SntProductCategory.ETHANOL:
                            result.Add("Этиловый спирт");
                            break;
                        case SntProductCategory.WINEMATERIAL:
                            result.Add("Виноматериалы");
                            break;
                        case SntProductCategory.ALCOHOLBEER:
                            result.Add("Пиво");
                            break;
                        case SntProductCategory.ALCOHOLEXCEPTBEER:
                            result.Add("Алкоголь(кроме пива)");
                            break;
                        case SntProductCategory.OIL:
                            result.Add("Нефть");
                            break;
                        case SntProductCategory.BIOFUEL:
                            result.Add("Биотопливо");
                            break;
                        case SntProductCategory.TOBACCO:
                            result.Add("Табак");
                            break;
                        case SntProductCategory.PRODUCTWITHDIGITALMARK:
                            result.Add("Цифровая маркировка");
                            break;
                        case SntProductCategory.EXPORTCONTROL:
                            result.Add("Экспортный контроль");
                            break;
                    }
            }
            return result.ToArray();
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The incoming labels are ignored: the result is always the full set of defined
            // members, whatever was passed.
            return (SntProductCategory[])Enum.GetValues(typeof(SntProductCategory));
        }
    }
}
