using System;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Resources {
	/// <summary>The product's translated texts, looked up by key in the chosen culture.</summary>
	[StandardModule]
	public static class Dictionary {
		private static readonly ResourceManager Texts = new ResourceManager("Telbebex.Resources.Dictionary", typeof(Dictionary).Assembly);

		/// <summary>The culture texts are taken in; by default the thread's UI culture.</summary>
		public static CultureInfo Culture { get; set; }

		/// <summary>The text under key; a key with no text comes back as it is.</summary>
		public static string GetResource(string key) => Texts.GetString(key, Culture ?? CultureInfo.CurrentUICulture) ?? key;

		/// <summary>The name of an Excel worksheet: its text, at most the 31 characters Excel allows.</summary>
		public static string GetWorksheetName(string key) {
			string name = GetResource(key);
			return name.Length > 31 ? name.Substring(0, 31) : name;
		}

		/// <summary>
		/// Gives each control of the form the text stored under "FormName.ControlName", and the
		/// form its text under "FormName".
		/// </summary>
		public static void ApplyResources(Control form) {
			string text = Texts.GetString(form.Name, Culture ?? CultureInfo.CurrentUICulture);
			if (text != null) form.Text = text;
			ApplyResources(form.Name, form.Controls);
		}

		private static void ApplyResources(string formName, Control.ControlCollection controls) {
			foreach (Control control in controls) {
				string text = Texts.GetString(formName + "." + control.Name, Culture ?? CultureInfo.CurrentUICulture);
				if (text != null) control.Text = text;
				ApplyResources(formName, control.Controls);
			}
		}
	}

	/// <summary>A form whose texts follow the culture it is set to.</summary>
	public class MILocalizableForm : Form {
		public enum SupportedCultures { en_US, bg_BG, ru_RU, de_DE, ro_RO, el_GR, tr_TR, sq_AL, sr_Latn_CS }

		public SupportedCultures Culture { get; set; } = SupportedCultures.en_US;
	}
}
