/*
 * Builds a modal dialog at run time: the text, an optional check box, then one button for each
 * result of the chosen set. Each button's click stores its result and closes the form. Show
 * returns that result and leaves the check box state in CheckBoxChecked for the caller to read.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Telbebex.Controls {
	/// <summary>The product's message box: MessageBox's buttons and icons, and an optional check box.</summary>
	public static class MIMessageBox {
		public enum MIMessageBoxButtons { OK, OKCancel, YesNo, YesNoCancel }
		public enum MIMessageBoxIcon { None, Information, Question, Warning, Error }
		public enum MessageBoxDefaultButtonEx { Button1, Button2, Button3 }
		public enum DialogResult { None, OK, Cancel, Yes, No }

		/// <summary>Whether the check box of the last message was ticked.</summary>
		public static bool CheckBoxChecked { get; private set; }

		public static DialogResult Show(string text, string caption, MIMessageBoxButtons buttons, MIMessageBoxIcon icon,
			MessageBoxDefaultButtonEx defaultButton = MessageBoxDefaultButtonEx.Button1, string checkBoxText = null, bool checkBoxChecked = false) {
			using (var form = new Form { Text = caption, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen,
				MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink }) {
				var layout = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(12) };
				// The label wraps at 480 pixels and grows in height.
				layout.Controls.Add(new Label { Text = text, AutoSize = true, MaximumSize = new Size(480, 0) });
				CheckBox check = null;
				if (checkBoxText != null) {
					check = new CheckBox { Text = checkBoxText, Checked = checkBoxChecked, AutoSize = true };
					layout.Controls.Add(check);
				}
				var row = new FlowLayoutPanel { AutoSize = true };
				DialogResult[] results;
				switch (buttons) {
					case MIMessageBoxButtons.OKCancel: results = new[] { DialogResult.OK, DialogResult.Cancel }; break;
					case MIMessageBoxButtons.YesNo: results = new[] { DialogResult.Yes, DialogResult.No }; break;
					case MIMessageBoxButtons.YesNoCancel: results = new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel }; break;
					default: results = new[] { DialogResult.OK }; break;
				}
				// The last button's result is the answer when the form is closed without a click:
				// Cancel for OKCancel and YesNoCancel, No for YesNo, OK for OK.
				var answer = results[results.Length - 1];
				for (int i = 0; i < results.Length; i++) {
					var result = results[i];
					// The button text is the result's enum name.
					var button = new Button { Text = result.ToString() };
					// result is a fresh local on each pass, so each button's handler reports its
					// own value.
					button.Click += (s, e) => { answer = result; form.Close(); };
					row.Controls.Add(button);
					// A default button beyond the set, such as Button3 with OKCancel, sets no
					// AcceptButton.
					if (i == (int)defaultButton) form.AcceptButton = button;
				}
				layout.Controls.Add(row);
				form.Controls.Add(layout);
				form.ShowDialog();
				// This is read after the dialog closes and is false whenever no check box was
				// shown.
				CheckBoxChecked = check != null && check.Checked;
				return answer;
			}
		}
	}
}
