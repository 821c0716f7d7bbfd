/*
 * Edits the shared company record Common.MyCompany through a dialog that has two groups of fields:
 * one for a legal entity and one for an individual entrepreneur. The constructor wires the events,
 * fills the region list and copies the current record into the controls. The registration-type
 * combo decides which of the two groups is shown. On save, the visible group is checked first and
 * written back, then the address fields are checked, trimmed and written. DialogResult is then set
 * to OK and the form closes; Cancel closes it with DialogResult.Cancel.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using WarehouseProEDIConnector.Helpers;
using WarehouseProEDIConnector.Models.Data.General;
using WarehouseProEDIConnector.Models.Data.XMLSerializer;

namespace WarehouseProEDIConnector.Forms
{
    public partial class CompanyRegistrationForm : Form
    {
        /// <summary>
        /// Backing table for the region combo. It is filled once by FillComboBox and stays bound to
        /// cbState for the form's lifetime.
        /// </summary>
        DataTable dt = new DataTable();
        public CompanyRegistrationForm()
        {
            InitializeComponent();

            // The handler is attached before SelectedIndex is set so that the assignment raises it
            // and applies the initial group visibility. Both group boxes sit at the same location,
            // so without this both would be visible at once.
            cbRegistrationType.SelectedIndexChanged += CbRegistrationType_SelectedIndexChanged;
            cbRegistrationType.SelectedIndex = 0;
            btnSave.Click += BtnSave_Click;
            btnCancel.Click += BtnCancel_Click;
            // Every box that should hold only a numeric code shares one KeyPress filter. The exact
            // lengths are enforced later in BtnSave_Click.
            tbZIPCode.KeyPress += Control_KeyPress_DigitsOnly;
            tbKPPCompany.KeyPress += Control_KeyPress_DigitsOnly;
            tbINNCompany.KeyPress += Control_KeyPress_DigitsOnly;
            tbOGRNCompany.KeyPress += Control_KeyPress_DigitsOnly;
            tbOGRNIndividual.KeyPress += Control_KeyPress_DigitsOnly;
            tbINNIndividual.KeyPress += Control_KeyPress_DigitsOnly;
            tbTaxBranchCompany.KeyPress += Control_KeyPress_DigitsOnly;
            tbTaxBranchIndividual.KeyPress += Control_KeyPress_DigitsOnly;

            // FillComboBox must run before FillForm, because FillForm selects a region through
            // cbState.SelectedValue, which needs the bound table and its ValueMember.
            FillComboBox();
            FillForm();
        }
        /// <summary>
        /// Builds one row per ERegionCode member, holding the member's numeric value and its
        /// description text. It then binds the table to cbState. Calling it a second time would try
        /// to add the same columns again.
        /// </summary>
        private void FillComboBox()
        {
            // Columns.Add with only a name creates string columns, so the IDs are stored as text;
            // this is why the save path parses SelectedValue back with int.Parse.
            dt.Columns.Add("ID");
            dt.Columns.Add("Name");

            foreach (var item in Enum.GetValues(typeof(ERegionCode)))
            {
                DataRow row = dt.NewRow();

                row[0] = (int)item;
                row[1] = Common.DescriptionAttr(item);

                dt.Rows.Add(row);
            }
            cbState.DataSource = dt;
            cbState.DisplayMember = "Name";
            cbState.ValueMember = "ID";
        }
        /// <summary>
        /// Copies Common.MyCompany into both field groups, so switching the type combo shows the
        /// same INN, OGRN, email, phone and tax branch values. Null strings become empty text.
        /// </summary>
        private void FillForm()
        {
            cbRegistrationType.SelectedIndex = 0;
            tbINNCompany.Text = Common.MyCompany.INN;
            tbINNIndividual.Text = Common.MyCompany.INN;
            // Collapses doubled quote characters in the stored name into single ones, e.g. ""X""
            // becomes "X".
            tbCompanyName.Text = (Common.MyCompany.CompanyName ?? string.Empty).Replace("\"\"", "\"");
            tbFullNameIndividual.Text = $"{Common.MyCompany.FullName.Last} {Common.MyCompany.FullName.First} {Common.MyCompany.FullName.Middle}";
            tbKPPCompany.Text = Common.MyCompany.KPP ?? string.Empty;
            tbEmailCompany.Text = Common.MyCompany.Email ?? string.Empty;
            tbEmailIndividual.Text = Common.MyCompany.Email ?? string.Empty;
            // Strips leading '+' and then leading '7' characters before the value goes into the
            // masked box, whose mask already begins with the literal "+7".
            tbPhoneCompany.Text = Common.MyCompany.Phone == null ? string.Empty : Common.MyCompany.Phone.TrimStart('+').TrimStart('7');
            tbPhoneIndividual.Text = Common.MyCompany.Phone ?? string.Empty;
            tbOGRNCompany.Text = Common.MyCompany.OGRN ?? string.Empty;
            tbOGRNIndividual.Text = Common.MyCompany.OGRN ?? string.Empty;
            tbTaxBranchCompany.Text = Common.MyCompany.TaxBranch ?? string.Empty;
            tbTaxBranchIndividual.Text = Common.MyCompany.TaxBranch ?? string.Empty;

            // A null stored region selects the value 0.
            cbState.SelectedValue = Common.MyCompany.Address.State ?? 0;
            tbZIPCode.Text = Common.MyCompany.Address.ZIP ?? string.Empty;
            tbDistrict.Text = Common.MyCompany.Address.District ?? string.Empty;
            tbCity.Text = Common.MyCompany.Address.City ?? string.Empty;
            tbSettlement.Text = Common.MyCompany.Address.Settlement ?? string.Empty;
            tbStreet.Text = Common.MyCompany.Address.Street ?? string.Empty;
            tbHouse.Text = Common.MyCompany.Address.House ?? string.Empty;
            tbBuilding.Text = Common.MyCompany.Address.Building ?? string.Empty;
            tbApartment.Text = Common.MyCompany.Address.Apartment ?? string.Empty;

            // The link handler is attached here rather than in the constructor; FillForm runs only
            // once, from the constructor, so it is attached once.
            linkOffer.LinkClicked += LinkOffer_LinkClicked;
        }
        /// <summary>
        /// Opens a fixed address through the shell's default handler for it.
        /// </summary>
        private void LinkOffer_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start("https://edo.platformaofd.ru/api/v1/subscribers/offer");
        }
        /// <summary>
        /// Validates and saves according to cbRegistrationType.SelectedIndex. Inside each branch,
        /// the first failing check shows an error, focuses the offending control and returns with
        /// the form left open.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            switch (cbRegistrationType.SelectedIndex)
            {
                // Legal-entity checks are exact lengths: INN 10, KPP 9, tax branch 4 and OGRN 13.
                // A valid email and a fully filled phone mask are also required. Only the name may
                // be any non-empty length.
                case 0:
                    #region Для юридического лица
                    if (tbCompanyName.Text.Length == 0)
                    {
                        MessageBox.Show("Введите название компании.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbCompanyName.Focus();
                        return;
                    }
                    if (tbINNCompany.Text.Length != 10)
                    {
                        MessageBox.Show("Невалидное значение ИНН.\nДолжно быть 10 цифр.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbINNCompany.Focus();
                        return;
                    }
                    if (tbKPPCompany.Text.Length != 9)
                    {
                        MessageBox.Show("Невалидное значение КПП.\nДолжно быть 9 цифр.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbKPPCompany.Focus();
                        return;
                    }
                    if (tbTaxBranchCompany.Text.Length != 4)
                    {
                        MessageBox.Show("Невалидное значение Кода налового органа.\nДолжно быть 4 цифры.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbTaxBranchCompany.Focus();
                        return;
                    }
                    if (tbOGRNCompany.Text.Length != 13)
                    {
                        MessageBox.Show("Невалидное значение ОГРН.\nДолжно быть 13 цифр.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbOGRNCompany.Focus();
                        return;
                    }
                    if (!Validator.IsValidMail(tbEmailCompany.Text))
                    {
                        MessageBox.Show("Неправильный email.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbEmailCompany.Focus();
                        return;
                    }
                    if (!tbPhoneCompany.MaskCompleted)
                    {
                        MessageBox.Show("Неправильный телефон.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbPhoneCompany.Focus();
                        return;
                    }

                    Common.MyCompany.CompanyName = tbCompanyName.Text;
                    Common.MyCompany.Email = tbEmailCompany.Text;
                    Common.MyCompany.INN = tbINNCompany.Text;
                    Common.MyCompany.KPP = tbKPPCompany.Text;
                    Common.MyCompany.OGRN = tbOGRNCompany.Text;
                    Common.MyCompany.TaxBranch = tbTaxBranchCompany.Text;
                    // The phone is stored as the digits that Validator.GetDigitsOnly extracts from
                    // the masked text, not the mask's display form.
                    Common.MyCompany.Phone = Validator.GetDigitsOnly(tbPhoneCompany.Text);
                    Common.MyCompany.RegistrationType = ERegistrationType.LE;
                    #endregion
                    break;
                case 1:
                    #region Для ИП
                    if (tbFullNameIndividual.Text.Length == 0)
                    {
                        MessageBox.Show("Введите ваши ФИО в полном формате.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbFullNameIndividual.Focus();
                        return;
                    }
                    // Counts the space-separated words of the full name. Runs of spaces are
                    // ignored, so "A  B C" counts 3; fewer than 3 words is rejected.
                    int splitLen = 0;
                    foreach (string keyword in tbFullNameIndividual.Text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                        splitLen++;
                    if (splitLen < 3)
                    {
                        MessageBox.Show("Невалидное значение ФИО.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbFullNameIndividual.Focus();
                        return;
                    }
                    // The individual's INN must be 12 digits and the OGRN 15, unlike the 10 and 13
                    // required in the legal-entity branch.
                    if(tbINNIndividual.Text.Length != 12)
                    {
                        MessageBox.Show("Невалидное значение ИНН.\nДолжно быть 12 цифр.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbINNIndividual.Focus();
                        return;
                    }
                    if (tbTaxBranchIndividual.Text.Length != 4)
                    {
                        MessageBox.Show("Невалидное значение Кода налового органа.\nДолжно быть 4 цифры.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbTaxBranchIndividual.Focus();
                        return;
                    }
                    if (tbOGRNIndividual.Text.Length != 15)
                    {
                        MessageBox.Show("Невалидное значение ОГРН.\nДолжно быть 15 цифр.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbOGRNIndividual.Focus();
                        return;
                    }
                    if (!Validator.IsValidMail(tbEmailIndividual.Text))
                    {
                        MessageBox.Show("Неправильный email.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbEmailIndividual.Focus();
                        return;
                    }
                    if (!tbPhoneIndividual.MaskCompleted)
                    {
                        MessageBox.Show("Неправильный телефон.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        tbPhoneIndividual.Focus();
                        return;
                    }

                    // Splits the name into its parts. The first word becomes Last and the second
                    // becomes First. All remaining words, joined by single spaces, become Middle;
                    // for "A B C D" that gives Last A, First B, Middle "C D".
                    Common.MyCompany.FullName.Last = tbFullNameIndividual.Text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[0];
                    Common.MyCompany.FullName.First = tbFullNameIndividual.Text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[1];
                    Common.MyCompany.FullName.Middle = string.Empty;
                    // f counts the words seen so far, and words after the second are appended to
                    // Middle, each followed by a space.
                    int f = 0;
                    foreach (string keyword in tbFullNameIndividual.Text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        f++;
                        if (f > 2)
                        {
                            Common.MyCompany.FullName.Middle = $"{Common.MyCompany.FullName.Middle}{keyword} ";
                        }
                    }
                    // Removes the trailing space left by the loop's last append.
                    Common.MyCompany.FullName.Middle = Common.MyCompany.FullName.Middle.TrimEnd(new char[] { ' ' });
                    Common.MyCompany.Email = tbEmailIndividual.Text;
                    Common.MyCompany.INN = tbINNIndividual.Text;
                    Common.MyCompany.OGRN = tbOGRNIndividual.Text;
                    Common.MyCompany.TaxBranch = tbTaxBranchIndividual.Text;
                    Common.MyCompany.Phone = Validator.GetDigitsOnly(tbPhoneIndividual.Text);
                    Common.MyCompany.RegistrationType = ERegistrationType.SP;
                    #endregion
                    break;
            }

            #region Проверка на корректность адреса

            // The address checks run after the entity fields have already been written to
            // Common.MyCompany. A failure here therefore returns with those entity changes kept
            // and the dialog still open.
            if (cbState.SelectedIndex == -1)
            {
                MessageBox.Show("Не выбран регион.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                cbState.Focus();
                return;
            }
            // The ZIP is optional: an empty box passes, but any non-empty value must be exactly 6
            // digits.
            if (tbZIPCode.Text.Length > 0 && tbZIPCode.Text.Length != 6)
            {
                MessageBox.Show("Не правильный индекс.\nИндекс должен содержать 6 цифр", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                tbZIPCode.Focus();
                return;
            }

            // Each non-empty address part is trimmed and cut to its limit, which is 50 characters
            // for district, city, settlement and street and 20 for house, building and apartment.
            // The boxes are updated so they show the stored values.
            if (tbDistrict.Text.Length > 0)
            {
                tbDistrict.Text = NormalizeLength(tbDistrict.Text.Trim(), 50);
            }

            if (tbCity.Text.Length > 0)
            {
                tbCity.Text = NormalizeLength(tbCity.Text.Trim(), 50);
            }

            if (tbSettlement.Text.Length > 0)
            {
                tbSettlement.Text = NormalizeLength(tbSettlement.Text.Trim(), 50);
            }

            if (tbStreet.Text.Length > 0)
            {
                tbStreet.Text = NormalizeLength(tbStreet.Text.Trim(), 50);
            }

            if (tbHouse.Text.Length > 0)
            {
                tbHouse.Text = NormalizeLength(tbHouse.Text.Trim(), 20);
            }

            if (tbBuilding.Text.Length > 0)
            {
                tbBuilding.Text = NormalizeLength(tbBuilding.Text.Trim(), 20);
            }

            if (tbApartment.Text.Length > 0)
            {
                tbApartment.Text = NormalizeLength(tbApartment.Text.Trim(), 20);
            }

            Common.MyCompany.Address.City = tbCity.Text;
            Common.MyCompany.Address.ZIP = tbZIPCode.Text;
            Common.MyCompany.Address.District = tbDistrict.Text;
            Common.MyCompany.Address.Settlement = tbSettlement.Text;
            Common.MyCompany.Address.Street = tbStreet.Text;
            Common.MyCompany.Address.House = tbHouse.Text;
            Common.MyCompany.Address.Building = tbBuilding.Text;
            Common.MyCompany.Address.Apartment = tbApartment.Text;
            // SelectedValue holds the string form of the region ID from the table, so it is parsed
            // back into an int.
            Common.MyCompany.Address.State = int.Parse(cbState.SelectedValue.ToString());
            // Builds a single pipe-separated string. It starts with the fixed value "643",
            // followed by ZIP, region ID, district, settlement, street, house, building and
            // apartment. Empty parts still keep their separators, e.g. "643||77|||…".
            Common.MyCompany.Address.FullAddress = string.Join("|",
                "643",
                tbZIPCode.Text,
                cbState.SelectedValue.ToString(),
                tbDistrict.Text,
                tbSettlement.Text,
                tbStreet.Text,
                tbHouse.Text,
                tbBuilding.Text,
                tbApartment.Text
            );
            #endregion

            // Callers can read DialogResult OK to know the record was updated.
            DialogResult = DialogResult.OK;
            Close();
        }
        /// <summary>
        /// Cuts value to at most maxLength characters and returns shorter strings unchanged; for
        /// example, a 55-character street keeps its first 50 characters.
        /// </summary>
        private string NormalizeLength(string value, int maxLength)
        {
            if (value.Length > maxLength)
            {
                return value.Substring(0, maxLength);
            }
            return value;
        }
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
        /// <summary>
        /// Rejects any character that is neither a digit nor a control character, so Backspace and
        /// other control keys still work.
        /// </summary>
        private void Control_KeyPress_DigitsOnly(object sender, KeyPressEventArgs e)
        {
            if (!Char.IsControl(e.KeyChar) && !Char.IsDigit(e.KeyChar))
            {
                e.Handled = true;
            }
        }
        /// <summary>
        /// Index 0 shows the legal-entity group and index 1 shows the individual group. Because
        /// both groups occupy the same area, only one of them may be visible at a time.
        /// </summary>
        private void CbRegistrationType_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (cbRegistrationType.SelectedIndex)
            {
                case 0://ООО
                    gpbCompany.Visible = true;
                    gpbIndividual.Visible = false;
                    break;
                case 1://ИП
                    gpbCompany.Visible = false;
                    gpbIndividual.Visible = true;
                    break;
            }
        }
    }
}
