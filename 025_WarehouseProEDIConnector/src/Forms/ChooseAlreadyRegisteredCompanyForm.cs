/*
 * Lists each company of CompaniesList, which the caller has to set before showing the dialog,
 * because the Load handler enumerates it. Choose copies the selected entry's EDIID and EDIGID and
 * closes with OK. The second button is the cancel button, so clicking it or pressing Escape closes
 * with Cancel, and the two IDs keep their defaults (0 and null).
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using WarehouseProEDIConnector.Models.Data.General;

namespace WarehouseProRussianEDIConnector.Forms
{
    /// <summary>
    /// Lists the subscribers the operator holds for the company's INN; OK takes the chosen one,
    /// Cancel registers the company anew.
    /// </summary>
    public class ChooseAlreadyRegisteredCompanyForm : Form
    {
        private readonly ListBox lbCompanies = new ListBox { Name = "lbCompanies", Left = 12, Top = 12, Width = 460, Height = 150 };
        private readonly Button btnChoose = new Button { Name = "btnChoose", Text = "Выбрать", Left = 292, Top = 172, Width = 85 };
        private readonly Button btnRegister = new Button { Name = "btnRegister", Text = "Новая", Left = 387, Top = 172, Width = 85, DialogResult = DialogResult.Cancel };

        public List<SCompany> CompaniesList { get; set; }
        public long CompanyEDIID { get; private set; }
        public string CompanyEDIGID { get; private set; }

        public ChooseAlreadyRegisteredCompanyForm()
        {
            Text = "Организация уже зарегистрирована";
            ClientSize = new System.Drawing.Size(484, 206);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.AddRange(new Control[] { lbCompanies, btnChoose, btnRegister });
            CancelButton = btnRegister;
            // The list is filled on Load, not in the constructor, so a CompaniesList set after
            // construction is still shown.
            Load += (sender, e) =>
            {
                // A null FullAddress, City or KPP adds nothing to the concatenated line rather
                // than throwing.
                foreach (SCompany company in CompaniesList)
                    lbCompanies.Items.Add(company.CompanyName + ", ИНН " + company.INN + ", КПП " + company.KPP + ", " + company.Address.FullAddress);
                // Preselecting the first entry lets Choose work without a click.
                if (lbCompanies.Items.Count > 0)
                    lbCompanies.SelectedIndex = 0;
            };
            btnChoose.Click += BtnChoose_Click;
        }

        private void BtnChoose_Click(object sender, EventArgs e)
        {
            // With an empty list, Choose does nothing and the dialog stays open.
            if (lbCompanies.SelectedIndex < 0)
                return;
            // The list box index equals the CompaniesList index because the entries were added in
            // list order and nothing else is added.
            CompanyEDIID = CompaniesList[lbCompanies.SelectedIndex].EDIID;
            CompanyEDIGID = CompaniesList[lbCompanies.SelectedIndex].EDIGID;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
