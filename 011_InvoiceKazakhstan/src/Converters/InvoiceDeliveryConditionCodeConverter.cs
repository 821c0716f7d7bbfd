/*
 * Maps three-letter delivery condition codes to display strings and maps those exact strings back
 * to the code. Each display string puts the code before a dash and a Russian description.
 * InvoiceDeliveryConditionCodesConverter builds its choice list by calling Convert, so these
 * strings are also the items offered for selection. The two switches must stay in step: a string
 * changed in only one of them stops converting back.
 */
namespace InvoiceKazakhstan.Converters
{
	using System;
	using System.Windows.Data;
    
	public class InvoiceDeliveryConditionCodeConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// The cast throws for non-string input. A null string matches no case, and neither
			// does an unknown code; both produce an empty string.
			switch ((string)value)
			{
				case "CFR": result = "CFR - СТОИМОСТЬ И ФРАХТ"; break;
				case "CIF": result = "CIF - СТОИМОСТЬ, СТРАХОВАНИЕ И ФРАХТ"; break;
				case "CIP": result = "CIP - ПЕРЕВОЗКА И СТРАХОВАНИЕ ОПЛАЧЕНЫ ДО..."; break;
				case "CPT": result = "CPT - ПЕРЕВОЗКА ОПЛАЧЕНА ДО..."; break;
				case "DAF": result = "DAF - ФРАНКО-ГРАНИЦА"; break;
				case "DAP": result = "DAP - ПОСТАВКА В ПУНКТЕ"; break;
				case "DAT": result = "DAT - ПОСТАВКА НА ТЕРМИНАЛЕ"; break;
				case "DDP": result = "DDP - ПОСТАВКА С ОПЛАТОЙ ПОШЛИНЫ"; break;
				case "DDU": result = "DDU - ПОСТАВКА БЕЗ ОПЛАТЫ ПОШЛИНЫ"; break;
				case "DEQ": result = "DEQ - ПОСТАВКА С ПРИСТАНИ"; break;
				case "DES": result = "DES - ПОСТАВКА С СУДНА"; break;
				case "EXW": result = "EXW - ФРАНКО - ЗАВОД"; break;
				case "FAS": result = "FAS - СВОБОДНО ВДОЛЬ БОРТА СУДНА"; break;
				case "FCA": result = "FCA - ФРАНКО - ПЕРЕВОЗЧИК"; break;
				case "FOB": result = "FOB - СВОБОДНО НА БОРТУ СУДНА"; break;
				// This label contains a tab character. ConvertBack must match that tab exactly.
				case "XXX": result = "XXX - ИНОЕ НАИМЕНОВАНИЕ УСЛОВИЯ\tПОСТАВКИ"; break;
			}

			return result;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			string result = string.Empty;
			// Matches the whole display string, including the tab in the XXX entry. Calling
			// ToString means null input throws. Any other text returns an empty code, including
			// the blank first entry of the codes list, so choosing the blank entry clears the
			// code.
			switch (value.ToString())
			{
				case "CFR - СТОИМОСТЬ И ФРАХТ": result = "CFR"; break;
				case "CIF - СТОИМОСТЬ, СТРАХОВАНИЕ И ФРАХТ": result = "CIF"; break;
				case "CIP - ПЕРЕВОЗКА И СТРАХОВАНИЕ ОПЛАЧЕНЫ ДО...": result = "CIP"; break;
				case "CPT - ПЕРЕВОЗКА ОПЛАЧЕНА ДО...": result = "CPT"; break;
				case "DAF - ФРАНКО-ГРАНИЦА": result = "DAF"; break;
				case "DAP - ПОСТАВКА В ПУНКТЕ": result = "DAP"; break;
				case "DAT - ПОСТАВКА НА ТЕРМИНАЛЕ": result = "DAT"; break;
				case "DDP - ПОСТАВКА С ОПЛАТОЙ ПОШЛИНЫ": result = "DDP"; break;
				case "DDU - ПОСТАВКА БЕЗ ОПЛАТЫ ПОШЛИНЫ": result = "DDU"; break;
				case "DEQ - ПОСТАВКА С ПРИСТАНИ": result = "DEQ"; break;
				case "DES - ПОСТАВКА С СУДНА": result = "DES"; break;
				case "EXW - ФРАНКО - ЗАВОД": result = "EXW"; break;
				case "FAS - СВОБОДНО ВДОЛЬ БОРТА СУДНА": result = "FAS"; break;
				case "FCA - ФРАНКО - ПЕРЕВОЗЧИК": result = "FCA"; break;
				case "FOB - СВОБОДНО НА БОРТУ СУДНА": result = "FOB"; break;
				case "XXX - ИНОЕ НАИМЕНОВАНИЕ УСЛОВИЯ\tПОСТАВКИ": result = "XXX"; break;
			}

			return result;
		}
	}
}
