/*
 * Shows a fixed-size dialog asking for an e-mail and a phone number, and returns them through
 * Email and Phone. On a bad e-mail or an incomplete phone mask, Save shows an error box and keeps
 * the dialog open. Only when both checks pass does it set DialogResult to OK and close. Cancel, by
 * button or Esc, closes with DialogResult.Cancel.
 */
using System;
using System.Windows.Forms;
using WarehouseProEDIConnector.Helpers;

namespace WarehouseProRussianEDIConnector.Forms
{
    /// <summary>Asks the e-mail and phone with which the certificate's owner is registered at the operator.</summary>
    public class UserRegistrationForm : Form
    {
        private readonly TextBox tbEmail = new TextBox { Name = "tbEmail", Left = 120, Top = 12, Width = 220 };
        /// <summary>
        /// In the mask, 9 marks an optional digit and 0 a required one, so MaskCompleted turns true
        /// once the seven 0 positions are filled, even if the three bracketed ones stay blank.
        /// </summary>
        private readonly MaskedTextBox tbPhone = new MaskedTextBox { Name = "tbPhone", Left = 120, Top = 42, Width = 220, Mask = "+7 (999) 000-0000" };
        /// <summary>
        /// btnSave has no DialogResult, so a click does not close the form by itself; BtnSave_Click
        /// decides whether it closes.
        /// </summary>
        private readonly Button btnSave = new Button { Name = "btnSave", Text = "Сохранить", Left = 180, Top = 76, Width = 75 };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Отмена", Left = 265, Top = 76, Width = 75, DialogResult = DialogResult.Cancel };

        public string Email { get { return tbEmail.Text; } }
        public string Phone { get { return Validator.GetDigitsOnly(tbPhone.Text); } }

        public UserRegistrationForm()
        {
            Text = "Регистрация пользователя";
            ClientSize = new System.Drawing.Size(352, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(new Label { Text = "Email:", Left = 12, Top = 15, Width = 100 });
            Controls.Add(new Label { Text = "Телефон:", Left = 12, Top = 45, Width = 100 });
            Controls.AddRange(new Control[] { tbEmail, tbPhone, btnSave, btnCancel });
            CancelButton = btnCancel;
            btnSave.Click += BtnSave_Click;
        }

        private void BtnSave_Click(object sender, EventArgs e)
        {
            if (!Validator.IsValidMail(tbEmail.Text))
            {
                MessageBox.Show("Неправильный email.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            if (!tbPhone.MaskCompleted)
            {
                MessageBox.Show("Неправильный телефон.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
