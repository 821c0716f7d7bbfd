/*
 * Maps a single operation code to its description, and a description back to a code. It uses its
 * own dictionary, whose entries are identical to those in OperCodeToCollectionConverter. Null or
 * empty input gives an empty string in both directions.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace InvoiceKazakhstan.Converters
{
    public class OperCodeToStringConverter : IValueConverter
    {
        /// <summary>
        /// The two converters hold separate dictionaries with the same contents. A code added or
        /// reworded here must be changed in OperCodeToCollectionConverter as well, or the single
        /// and list bindings will disagree.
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
            string item = string.Empty;
            // The value is turned into text with ToString, so a numeric code also works. An int 7
            // becomes "7" and returns "Отгрузка АП оптовиком в розницу". A code missing from the
            // table, such as "4", throws KeyNotFoundException.
            if (value != null && !string.IsNullOrEmpty(value.ToString())) { item = OperationCodeDict[value.ToString()]; }
            return item;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string Key = string.Empty;
            // This is a reverse lookup by description. For a description held under several keys,
            // the first key enumerated wins. An unknown description returns null, not the empty
            // string Key started with.
            if (value != null && !string.IsNullOrEmpty(value.ToString())) { Key = OperationCodeDict.FirstOrDefault(x => x.Value == value.ToString()).Key; }
            return Key;
        }
    }
}
