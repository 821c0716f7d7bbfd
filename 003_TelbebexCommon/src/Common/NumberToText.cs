using System;
using System.Collections.Generic;
using static Telbebex.Common.CommonModule;

namespace Telbebex.Common {
	/// <summary>
	/// Amounts in words, as printed documents write them ("in words: ..."): the whole part in words
	/// of the language and the country's currency, the cents in figures. Bulgarian, Russian (also
	/// for Belorussian and Ukrainian) and English (every other language).
	/// </summary>
	public static class NumberToText {
		/// <summary>A currency's names: singular, plural (2-4 in Russian), plural of many; cents likewise.</summary>
		private class Currency {
			public string[] Major, Minor;
			public bool Feminine;
		}

		private static readonly Dictionary<string, Currency> Currencies = new Dictionary<string, Currency> {
			{ "bg:BGN", new Currency { Major = new[] { "лев", "лева", "лева" }, Minor = new[] { "ст.", "ст.", "ст." } } },
			{ "ru:BGN", new Currency { Major = new[] { "лев", "лева", "левов" }, Minor = new[] { "стотинка", "стотинки", "стотинок" } } },
			{ "en:BGN", new Currency { Major = new[] { "lev", "leva", "leva" }, Minor = new[] { "stotinka", "stotinki", "stotinki" } } },
			{ "ru:RUB", new Currency { Major = new[] { "рубль", "рубля", "рублей" }, Minor = new[] { "копейка", "копейки", "копеек" } } },
			{ "bg:RUB", new Currency { Major = new[] { "рубла", "рубли", "рубли" }, Minor = new[] { "копейка", "копейки", "копейки" } } },
			{ "en:RUB", new Currency { Major = new[] { "rouble", "roubles", "roubles" }, Minor = new[] { "kopeck", "kopecks", "kopecks" } } },
			{ "en:GBP", new Currency { Major = new[] { "pound", "pounds", "pounds" }, Minor = new[] { "penny", "pence", "pence" } } },
			{ "en:USD", new Currency { Major = new[] { "dollar", "dollars", "dollars" }, Minor = new[] { "cent", "cents", "cents" } } },
			{ "en:EUR", new Currency { Major = new[] { "euro", "euro", "euro" }, Minor = new[] { "cent", "cents", "cents" } } },
			{ "bg:EUR", new Currency { Major = new[] { "евро", "евро", "евро" }, Minor = new[] { "цент", "цента", "цента" } } },
			{ "ru:EUR", new Currency { Major = new[] { "евро", "евро", "евро" }, Minor = new[] { "цент", "цента", "центов" } } },
		};

		/// <summary>
		/// The amount in words, e.g. "Сто двадесет и три лева и 45 ст.", "Двадцать три рубля 00 копеек",
		/// "One hundred twenty-three pounds and 45 pence". A country with no currency of its own here
		/// gives the whole part and the cents as a fraction: "Twelve and 50/100".
		/// </summary>
		public static string Convert(decimal amount, TLanguage language, TCountry country) {
			string lang = language == TLanguage.Bulgarian ? "bg"
				: language == TLanguage.Russian || language == TLanguage.Belorussian || language == TLanguage.Ukrainian ? "ru" : "en";
			amount = Math.Round(amount, 2, MidpointRounding.AwayFromZero);
			bool negative = amount < 0;
			amount = Math.Abs(amount);
			long whole = (long)Math.Truncate(amount);
			int cents = (int)((amount - whole) * 100);
			Currencies.TryGetValue(lang + ":" + CurrencyOf(country), out Currency currency);

			string words = lang == "bg" ? Bulgarian(whole, currency?.Feminine ?? false) : lang == "ru" ? Russian(whole, currency?.Feminine ?? false) : English(whole);
			if (negative) words = (lang == "en" ? "minus " : "минус ") + words;
			string text;
			if (currency == null)
				text = string.Format("{0} {1} {2:00}/100", words, lang == "en" ? "and" : "и", cents);
			else if (lang == "ru")
				text = string.Format("{0} {1} {2:00} {3}", words, currency.Major[Form(whole)], cents, currency.Minor[Form(cents)]);
			else
				text = string.Format("{0} {1} {2} {3:00} {4}", words, currency.Major[whole == 1 ? 0 : 1], lang == "en" ? "and" : "и", cents, currency.Minor[cents == 1 ? 0 : 1]);
			return char.ToUpper(text[0]) + text.Substring(1);
		}

		private static string CurrencyOf(TCountry country) {
			switch (country) {
				case TCountry.Bulgaria: return "BGN";
				case TCountry.Russia: case TCountry.Belarus: return "RUB";
				case TCountry.UK: return "GBP";
				case TCountry.USA: return "USD";
				case TCountry.Greece: case TCountry.Cyprus: case TCountry.Malta: case TCountry.Germany: case TCountry.Austria:
				case TCountry.Spain: case TCountry.Finland: case TCountry.Latvia: case TCountry.Estonia: case TCountry.Ireland:
				case TCountry.Italy: case TCountry.Netherlands: case TCountry.Portugal: return "EUR";
				default: return "";
			}
		}

		/// <summary>Russian plural form: 0 for 1, 21 …; 1 for 2-4, 22-24 …; 2 for the rest and 11-19.</summary>
		private static int Form(long n) {
			if (n % 100 >= 11 && n % 100 <= 19) return 2;
			if (n % 10 == 1) return 0;
			return n % 10 >= 2 && n % 10 <= 4 ? 1 : 2;
		}

		private static readonly string[] EnSmall = { "zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten", "eleven",
			"twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen" };
		private static readonly string[] EnTens = { "", "", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety" };
		private static readonly string[] EnScales = { "", " thousand", " million", " billion", " trillion" };

		private static string English(long n) {
			if (n == 0) return EnSmall[0];
			var parts = new List<string>();
			for (int scale = 0; n > 0; scale++, n /= 1000) {
				int group = (int)(n % 1000);
				if (group == 0) continue;
				var words = new List<string>();
				if (group >= 100) words.Add(EnSmall[group / 100] + " hundred");
				int rest = group % 100;
				if (rest >= 20) words.Add(EnTens[rest / 10] + (rest % 10 > 0 ? "-" + EnSmall[rest % 10] : ""));
				else if (rest > 0) words.Add(EnSmall[rest]);
				parts.Insert(0, string.Join(" ", words) + EnScales[scale]);
			}
			return string.Join(" ", parts);
		}

		private static readonly string[] RuUnits = { "", "один", "два", "три", "четыре", "пять", "шесть", "семь", "восемь", "девять" };
		private static readonly string[] RuTeens = { "десять", "одиннадцать", "двенадцать", "тринадцать", "четырнадцать", "пятнадцать",
			"шестнадцать", "семнадцать", "восемнадцать", "девятнадцать" };
		private static readonly string[] RuTens = { "", "", "двадцать", "тридцать", "сорок", "пятьдесят", "шестьдесят", "семьдесят", "восемьдесят", "девяносто" };
		private static readonly string[] RuHundreds = { "", "сто", "двести", "триста", "четыреста", "пятьсот", "шестьсот", "семьсот", "восемьсот", "девятьсот" };
		private static readonly string[][] RuScales = { null, new[] { "тысяча", "тысячи", "тысяч" }, new[] { "миллион", "миллиона", "миллионов" },
			new[] { "миллиард", "миллиарда", "миллиардов" }, new[] { "триллион", "триллиона", "триллионов" } };

		private static string Russian(long n, bool feminine) {
			if (n == 0) return "ноль";
			var parts = new List<string>();
			for (int scale = 0; n > 0; scale++, n /= 1000) {
				int group = (int)(n % 1000);
				if (group == 0) continue;
				var words = new List<string>();
				if (group >= 100) words.Add(RuHundreds[group / 100]);
				int rest = group % 100;
				if (rest >= 10 && rest < 20) words.Add(RuTeens[rest - 10]);
				else {
					if (rest >= 20) words.Add(RuTens[rest / 10]);
					int unit = rest % 10;
					bool female = scale == 1 || (scale == 0 && feminine);
					if (unit > 0) words.Add(female && unit == 1 ? "одна" : female && unit == 2 ? "две" : RuUnits[unit]);
				}
				if (scale > 0) words.Add(RuScales[scale][Form(group)]);
				parts.Insert(0, string.Join(" ", words));
			}
			return string.Join(" ", parts);
		}

		private static readonly string[] BgUnits = { "", "един", "два", "три", "четири", "пет", "шест", "седем", "осем", "девет" };
		private static readonly string[] BgTeens = { "десет", "единадесет", "дванадесет", "тринадесет", "четиринадесет", "петнадесет",
			"шестнадесет", "седемнадесет", "осемнадесет", "деветнадесет" };
		private static readonly string[] BgTens = { "", "", "двадесет", "тридесет", "четиридесет", "петдесет", "шестдесет", "седемдесет", "осемдесет", "деветдесет" };
		private static readonly string[] BgHundreds = { "", "сто", "двеста", "триста", "четиристотин", "петстотин", "шестстотин", "седемстотин", "осемстотин", "деветстотин" };
		private static readonly string[][] BgScales = { null, new[] { "хиляда", "хиляди" }, new[] { "милион", "милиона" }, new[] { "милиард", "милиарда" }, new[] { "трилион", "трилиона" } };

		/// <summary>
		/// Bulgarian puts "и" before the last word of a group ("сто двадесет и три") and before a
		/// last group of one word ("хиляда и пет").
		/// </summary>
		private static string Bulgarian(long n, bool feminine) {
			if (n == 0) return "нула";
			var groups = new List<List<string>>();
			for (int scale = 0; n > 0; scale++, n /= 1000) {
				int group = (int)(n % 1000);
				if (group == 0) continue;
				var words = new List<string>();
				if (group >= 100) words.Add(BgHundreds[group / 100]);
				int rest = group % 100;
				if (rest >= 10 && rest < 20) words.Add(BgTeens[rest - 10]);
				else {
					if (rest >= 20) words.Add(BgTens[rest / 10]);
					int unit = rest % 10;
					bool female = scale == 1 || (scale == 0 && feminine);
					if (unit > 0) words.Add(female && unit == 1 ? "една" : female && unit == 2 ? "две" : BgUnits[unit]);
				}
				if (words.Count > 1) words.Insert(words.Count - 1, "и");
				if (scale == 1 && group == 1) words = new List<string> { BgScales[1][0] };
				else if (scale > 0) words.Add(BgScales[scale][group == 1 ? 0 : 1]);
				if (groups.Count == 1 && groups[0].Count == 1) groups[0].Insert(0, "и");
				groups.Insert(0, words);
			}
			return string.Join(" ", groups.ConvertAll(g => string.Join(" ", g)));
		}
	}
}
