/*
 * Translates a collection of operation-code strings into their Russian descriptions and back,
 * using one static table of code-to-description pairs. Convert looks up each non-empty code by
 * key. ConvertBack searches the table by description and takes the first matching key. Null or
 * empty entries become empty strings in both directions, so the output list keeps the input's
 * length and order.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class OperCodeToCollectionConverter : IValueConverter
    {
        /// <summary>
        /// Keys are codes as text, so a code must match exactly, for example "5" and not "05".
        /// Several descriptions sit under more than one key, such as 15, 26 and 34, or 38 and 39,
        /// so a description alone does not identify one code.
        /// </summary>
        static Dictionary<string, string> OperationCodeDict = new Dictionary<string, string>
            {
                { "1", "Отгрузка этилового спирта (ЭС) на производство алкогольной продукции (АП)" },
                { "2", "Отгрузка ЭС на медицинские нужды" },
                { "3", "Отгрузка ЭС на технические нужды" },
                { "5", "Отгрузка АП производителем оптовику" },
                { "6", "Отгрузка АП оптовиком оптовику" },
                { "7", "Отгрузка АП оптовиком в розницу" },
                { "8", "Отгрузка АП оптовиком производителю" },
                { "9", "Отгрузка АП розницей оптовику" },
                { "10", "Отгрузка АП производителем в розницу" },
                { "11", "Отгрузка АП розницей производителю" },
                { "15", "Отгрузка на территорию г. Байконур" },
                { "19", "Отгрузка поставщику нефти" },
                { "20", "Реализация оптовикам" },
                { "21", "Реализация в розничную сеть" },
                { "22", "Конечному потребителю!" },
                { "25", "Отгружено на переработку" },
                { "26", "Отгрузка на территорию г. Байконур" },
                { "28", "Отгрузка поставщику прочего сырья" },
                { "30", "Отгрузка производителю биотоплива" },
                { "31", "Отгрузка лицам, осуществляющим компаундирование нефтепродуктов" },
                { "34", "Отгрузка на территорию г. Байконур" },
                { "37", "Конечному потребителю!!" },
                { "38", "Реализация и (или) отгрузка лицом, осуществляющим производство табачных изделий (ТИ) оптовому реализатору" },
                { "39", "Реализация и (или) отгрузка лицом, осуществляющим производство табачных изделий (ТИ) оптовому реализатору" },
                { "40", "Реализация и (или) отгрузка лицом, осуществляющим оптовую реализацию ТИ оптовому реализатору" },
                { "41", "Реализация и (или) отгрузка лицом, осуществляющим оптовую реализацию ТИ розничному реализатору" },
                { "42", "Реализация и (или) отгрузка ТИ (без заключения договора в письменной форме на основании сделок, исполняемых при их совершении) розничному реализатору" },
                { "43", "Перемещение/передача ТИ без цели реализации" },
                { "44", "Конечному потребителю." },
                { "48", "Конечному потребителю!!!" },
            };


        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            ObservableCollection<string> result = new ObservableCollection<string>();
            if (value != null)
            {
                // The value must be an ObservableCollection of strings. For any other type, as
                // yields null, and iterating null throws NullReferenceException.
                foreach (string txt in value as ObservableCollection<string>)
                {
                    if (!string.IsNullOrEmpty(txt))
                    {
                        // The indexer throws KeyNotFoundException for a code absent from the
                        // table, such as "4".
                        result.Add(OperationCodeDict[txt]);
                    }
                    else
                    {
                        // An empty string is added rather than the entry being skipped, so index n
                        // of the result still matches index n of the input.
                        result.Add(string.Empty);
                    }
                }
            }
            return result;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            ObservableCollection<string> result = new ObservableCollection<string>();
            if (value != null)
            {
                foreach (string txt in value as ObservableCollection<string>)
                {
                    if (!string.IsNullOrEmpty(txt))
                    {
                        // For a shared description such as "Отгрузка на территорию г. Байконур",
                        // the key returned is whichever of 15, 26 or 34 the dictionary enumerates
                        // first. A description found nowhere yields a default pair, and its null
                        // Key is added.
                        result.Add(OperationCodeDict.FirstOrDefault(x => x.Value == txt).Key);
                    }
                    else
                    {
                        result.Add(string.Empty);
                    }
                }
            }
            return result;
        }
    }
}
