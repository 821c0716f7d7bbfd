using System;
using static Telbebex.Common.CommonModule;

namespace Telbebex.Common {
	/// <summary>
	/// An amount in words, as printed on documents: the whole units in the language's words, then
	/// the country's currency and the hundredths in figures ("Twelve pounds and 05 pence").
	/// </summary>
	public static class NumberToText {
		private static readonly string[] Ones = { "zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten",
			"eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen" };
		private static readonly string[] Tens = { "", "", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety" };
		private static readonly string[] Scales = { "", " thousand", " million", " billion" };

		public static string Convert(double amount, TLanguage language, TCountry country) {
			if (language != TLanguage.English) throw new NotSupportedException("No words for the language " + language);
			if (country != TCountry.UK) throw new NotSupportedException("No currency words for " + country);
			decimal rounded = Math.Round((decimal)amount, 2, MidpointRounding.AwayFromZero);
			long units = (long)Math.Floor(rounded);
			int hundredths = (int)((rounded - units) * 100);
			string words = English(units);
			return char.ToUpper(words[0]) + words.Substring(1) + (units == 1 ? " pound" : " pounds") + " and " + hundredths.ToString("00") + " pence";
		}

		private static string English(long number) {
			if (number == 0) return Ones[0];
			string words = "";
			for (int scale = 0; number > 0; scale++, number /= 1000) {
				int group = (int)(number % 1000);
				if (group > 0) words = (EnglishHundreds(group) + Scales[scale] + " " + words).Trim();
			}
			return words;
		}

		private static string EnglishHundreds(int number) {
			string words = number >= 100 ? Ones[number / 100] + " hundred " : "";
			number %= 100;
			if (number >= 20) words += Tens[number / 10] + (number % 10 > 0 ? "-" + Ones[number % 10] : "");
			else if (number > 0) words += Ones[number];
			return words.Trim();
		}
	}
}
