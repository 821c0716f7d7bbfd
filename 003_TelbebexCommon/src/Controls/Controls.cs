using System;
using System.ComponentModel;
using System.IO;
using Telbebex.Common;
using System.Drawing;
using System.Windows.Forms;
using Telbebex.Resources;

namespace Telbebex.Controls {
	/// <summary>The base of the product's forms: a localizable form in the chosen skin.</summary>
	public class MIForm : MILocalizableForm {
		protected override void OnLoad(System.EventArgs e) {
			SkinManager.Apply(this);
			base.OnLoad(e);
		}
	}

	public class MIButton : Button {
		/// <summary>A button that opens a list under a combo box.</summary>
		[DefaultValue(false)] public bool IsComboButton { get; set; }
	}

	public class MITouchButton : Button {
		public StringTrimming Trimming { get; set; } = StringTrimming.None;
	}

	public class MIComboBox : ComboBox { }
	public class MIGroupBox : GroupBox { }
	public class MILabel : Label { }
	public class MIPanel : Panel { }

	public class MITextBox : TextBox {
		public MITextBox() { }
		public MITextBox(IContainer container) { container?.Add(this); }
		/// <summary>Grey hint shown while the box is empty.</summary>
		public string Cue { get; set; }
		[DefaultValue(true)] public bool EnableEmpty { get; set; } = true;
		public bool IsOperational { get; set; }
		public bool BrowseButton { get; set; }
		public Button Browse_Button { get; set; }

		/// <summary>Lets only digits, the decimal separator and control keys in.</summary>
		public bool NumbersOnly { get; set; }

		protected override void OnKeyPress(KeyPressEventArgs e) {
			if (NumbersOnly && !char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar)
				&& e.KeyChar.ToString() != System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
				e.Handled = true;
			base.OnKeyPress(e);
		}
	}
	/// <summary>Reports an error to the user and to the program's log file.</summary>
	public static class ErrorReport {
		public static bool Silent { get; set; } = !Environment.UserInteractive || Environment.GetEnvironmentVariable("CI") != null;

		public static void ShowError(Exception ex, string source, string message) {
			string text = string.IsNullOrEmpty(message) ? ex.Message : message + Environment.NewLine + ex.Message;
			try {
				File.AppendAllText(Path.Combine(CommonModule.GetApplicationDataPath(), "Errors.log"),
					$"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {source}: {text}{Environment.NewLine}{ex}{Environment.NewLine}");
			} catch (IOException) {
			}
			if (!Silent) MessageBox.Show(text, source, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}
	}

}
