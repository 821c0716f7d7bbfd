namespace WarehouseProEDIConnector.Forms
{
    partial class CompanyRegistrationForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.ComboRaion = new System.Windows.Forms.ComboBox();
            this.gpbCompany = new System.Windows.Forms.GroupBox();
            this.tbPhoneCompany = new System.Windows.Forms.MaskedTextBox();
            this.tbTaxBranchCompany = new System.Windows.Forms.TextBox();
            this.lblTaxBranchCompany = new System.Windows.Forms.Label();
            this.lblPhoneCompany = new System.Windows.Forms.Label();
            this.tbEmailCompany = new System.Windows.Forms.TextBox();
            this.lblEmailCompany = new System.Windows.Forms.Label();
            this.tbKPPCompany = new System.Windows.Forms.TextBox();
            this.lblKPPCompany = new System.Windows.Forms.Label();
            this.tbINNCompany = new System.Windows.Forms.TextBox();
            this.lblINNCompany = new System.Windows.Forms.Label();
            this.tbOGRNCompany = new System.Windows.Forms.TextBox();
            this.tbCompanyName = new System.Windows.Forms.TextBox();
            this.lblCompanyName = new System.Windows.Forms.Label();
            this.lblOGRNCompany = new System.Windows.Forms.Label();
            this.tbDistrict = new System.Windows.Forms.TextBox();
            this.tbCity = new System.Windows.Forms.TextBox();
            this.tbStreet = new System.Windows.Forms.TextBox();
            this.tbZIPCode = new System.Windows.Forms.TextBox();
            this.tbBuilding = new System.Windows.Forms.TextBox();
            this.tbHouse = new System.Windows.Forms.TextBox();
            this.tbApartment = new System.Windows.Forms.TextBox();
            this.lblIndex = new System.Windows.Forms.Label();
            this.tbSettlement = new System.Windows.Forms.TextBox();
            this.gpbAddress = new System.Windows.Forms.GroupBox();
            this.lblApartment = new System.Windows.Forms.Label();
            this.lblBuilding = new System.Windows.Forms.Label();
            this.lblHouse = new System.Windows.Forms.Label();
            this.lblStreet = new System.Windows.Forms.Label();
            this.lblSettlement = new System.Windows.Forms.Label();
            this.lblCity = new System.Windows.Forms.Label();
            this.lblDistrict = new System.Windows.Forms.Label();
            this.lblState = new System.Windows.Forms.Label();
            this.cbState = new System.Windows.Forms.ComboBox();
            this.cbRegistrationType = new System.Windows.Forms.ComboBox();
            this.lblRegistrationType = new System.Windows.Forms.Label();
            this.gpbIndividual = new System.Windows.Forms.GroupBox();
            this.tbPhoneIndividual = new System.Windows.Forms.MaskedTextBox();
            this.lblPhoneIndividual = new System.Windows.Forms.Label();
            this.tbTaxBranchIndividual = new System.Windows.Forms.TextBox();
            this.lblTaxBranchIndividual = new System.Windows.Forms.Label();
            this.tbEmailIndividual = new System.Windows.Forms.TextBox();
            this.lblEmailIndividual = new System.Windows.Forms.Label();
            this.tbOGRNIndividual = new System.Windows.Forms.TextBox();
            this.tbINNIndividual = new System.Windows.Forms.TextBox();
            this.lblINNIndividual = new System.Windows.Forms.Label();
            this.tbFullNameIndividual = new System.Windows.Forms.TextBox();
            this.lblFullName = new System.Windows.Forms.Label();
            this.lblOGRNIndividual = new System.Windows.Forms.Label();
            this.linkOffer = new System.Windows.Forms.LinkLabel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.gpbCompany.SuspendLayout();
            this.gpbAddress.SuspendLayout();
            this.gpbIndividual.SuspendLayout();
            this.SuspendLayout();
            // 
            // ComboRaion
            // 
            this.ComboRaion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ComboRaion.FormattingEnabled = true;
            this.ComboRaion.Location = new System.Drawing.Point(153, 68);
            this.ComboRaion.MaxDropDownItems = 30;
            this.ComboRaion.Name = "ComboRaion";
            this.ComboRaion.Size = new System.Drawing.Size(121, 21);
            this.ComboRaion.TabIndex = 0;
            // 
            // gpbCompany
            // 
            this.gpbCompany.Controls.Add(this.tbPhoneCompany);
            this.gpbCompany.Controls.Add(this.tbTaxBranchCompany);
            this.gpbCompany.Controls.Add(this.lblTaxBranchCompany);
            this.gpbCompany.Controls.Add(this.lblPhoneCompany);
            this.gpbCompany.Controls.Add(this.tbEmailCompany);
            this.gpbCompany.Controls.Add(this.lblEmailCompany);
            this.gpbCompany.Controls.Add(this.tbKPPCompany);
            this.gpbCompany.Controls.Add(this.lblKPPCompany);
            this.gpbCompany.Controls.Add(this.tbINNCompany);
            this.gpbCompany.Controls.Add(this.lblINNCompany);
            this.gpbCompany.Controls.Add(this.tbOGRNCompany);
            this.gpbCompany.Controls.Add(this.tbCompanyName);
            this.gpbCompany.Controls.Add(this.lblCompanyName);
            this.gpbCompany.Controls.Add(this.lblOGRNCompany);
            this.gpbCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.gpbCompany.Location = new System.Drawing.Point(2, 39);
            this.gpbCompany.Name = "gpbCompany";
            this.gpbCompany.Size = new System.Drawing.Size(498, 145);
            this.gpbCompany.TabIndex = 21;
            this.gpbCompany.TabStop = false;
            this.gpbCompany.Text = "Данные по организации";
            // 
            // tbPhoneCompany
            // 
            this.tbPhoneCompany.Location = new System.Drawing.Point(330, 91);
            this.tbPhoneCompany.Mask = "+7 (999) 000-0000";
            this.tbPhoneCompany.Name = "tbPhoneCompany";
            this.tbPhoneCompany.Size = new System.Drawing.Size(159, 21);
            this.tbPhoneCompany.TabIndex = 7;
            // 
            // tbTaxBranchCompany
            // 
            this.tbTaxBranchCompany.Location = new System.Drawing.Point(163, 117);
            this.tbTaxBranchCompany.MaxLength = 4;
            this.tbTaxBranchCompany.Name = "tbTaxBranchCompany";
            this.tbTaxBranchCompany.Size = new System.Drawing.Size(84, 21);
            this.tbTaxBranchCompany.TabIndex = 8;
            // 
            // lblTaxBranchCompany
            // 
            this.lblTaxBranchCompany.AutoSize = true;
            this.lblTaxBranchCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblTaxBranchCompany.Location = new System.Drawing.Point(8, 120);
            this.lblTaxBranchCompany.Name = "lblTaxBranchCompany";
            this.lblTaxBranchCompany.Size = new System.Drawing.Size(149, 13);
            this.lblTaxBranchCompany.TabIndex = 15;
            this.lblTaxBranchCompany.Text = "Код налогового органа:";
            // 
            // lblPhoneCompany
            // 
            this.lblPhoneCompany.AutoSize = true;
            this.lblPhoneCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblPhoneCompany.Location = new System.Drawing.Point(289, 93);
            this.lblPhoneCompany.Name = "lblPhoneCompany";
            this.lblPhoneCompany.Size = new System.Drawing.Size(37, 13);
            this.lblPhoneCompany.TabIndex = 14;
            this.lblPhoneCompany.Text = "Тел.:";
            // 
            // tbEmailCompany
            // 
            this.tbEmailCompany.BackColor = System.Drawing.SystemColors.Window;
            this.tbEmailCompany.Location = new System.Drawing.Point(98, 42);
            this.tbEmailCompany.MaxLength = 45;
            this.tbEmailCompany.Name = "tbEmailCompany";
            this.tbEmailCompany.Size = new System.Drawing.Size(391, 21);
            this.tbEmailCompany.TabIndex = 3;
            // 
            // lblEmailCompany
            // 
            this.lblEmailCompany.AutoSize = true;
            this.lblEmailCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblEmailCompany.Location = new System.Drawing.Point(8, 45);
            this.lblEmailCompany.Name = "lblEmailCompany";
            this.lblEmailCompany.Size = new System.Drawing.Size(48, 13);
            this.lblEmailCompany.TabIndex = 12;
            this.lblEmailCompany.Text = "E-mail:";
            // 
            // tbKPPCompany
            // 
            this.tbKPPCompany.Location = new System.Drawing.Point(330, 67);
            this.tbKPPCompany.MaxLength = 9;
            this.tbKPPCompany.Name = "tbKPPCompany";
            this.tbKPPCompany.Size = new System.Drawing.Size(159, 21);
            this.tbKPPCompany.TabIndex = 5;
            // 
            // lblKPPCompany
            // 
            this.lblKPPCompany.AutoSize = true;
            this.lblKPPCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblKPPCompany.Location = new System.Drawing.Point(289, 69);
            this.lblKPPCompany.Name = "lblKPPCompany";
            this.lblKPPCompany.Size = new System.Drawing.Size(36, 13);
            this.lblKPPCompany.TabIndex = 10;
            this.lblKPPCompany.Text = "КПП:";
            // 
            // tbINNCompany
            // 
            this.tbINNCompany.Location = new System.Drawing.Point(98, 66);
            this.tbINNCompany.MaxLength = 10;
            this.tbINNCompany.Name = "tbINNCompany";
            this.tbINNCompany.Size = new System.Drawing.Size(149, 21);
            this.tbINNCompany.TabIndex = 4;
            // 
            // lblINNCompany
            // 
            this.lblINNCompany.AutoSize = true;
            this.lblINNCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblINNCompany.Location = new System.Drawing.Point(8, 69);
            this.lblINNCompany.Name = "lblINNCompany";
            this.lblINNCompany.Size = new System.Drawing.Size(36, 13);
            this.lblINNCompany.TabIndex = 8;
            this.lblINNCompany.Text = "ИНН:";
            // 
            // tbOGRNCompany
            // 
            this.tbOGRNCompany.Location = new System.Drawing.Point(98, 91);
            this.tbOGRNCompany.MaxLength = 15;
            this.tbOGRNCompany.Name = "tbOGRNCompany";
            this.tbOGRNCompany.Size = new System.Drawing.Size(149, 21);
            this.tbOGRNCompany.TabIndex = 6;
            // 
            // tbCompanyName
            // 
            this.tbCompanyName.Location = new System.Drawing.Point(98, 16);
            this.tbCompanyName.MaxLength = 100;
            this.tbCompanyName.Name = "tbCompanyName";
            this.tbCompanyName.Size = new System.Drawing.Size(391, 21);
            this.tbCompanyName.TabIndex = 2;
            // 
            // lblCompanyName
            // 
            this.lblCompanyName.AutoSize = true;
            this.lblCompanyName.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblCompanyName.Location = new System.Drawing.Point(8, 19);
            this.lblCompanyName.Name = "lblCompanyName";
            this.lblCompanyName.Size = new System.Drawing.Size(49, 13);
            this.lblCompanyName.TabIndex = 2;
            this.lblCompanyName.Text = "Фирма:";
            // 
            // lblOGRNCompany
            // 
            this.lblOGRNCompany.AutoSize = true;
            this.lblOGRNCompany.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblOGRNCompany.Location = new System.Drawing.Point(8, 94);
            this.lblOGRNCompany.Name = "lblOGRNCompany";
            this.lblOGRNCompany.Size = new System.Drawing.Size(42, 13);
            this.lblOGRNCompany.TabIndex = 1;
            this.lblOGRNCompany.Text = "ОГРН:";
            // 
            // tbDistrict
            // 
            this.tbDistrict.Location = new System.Drawing.Point(208, 46);
            this.tbDistrict.Name = "tbDistrict";
            this.tbDistrict.Size = new System.Drawing.Size(281, 21);
            this.tbDistrict.TabIndex = 12;
            // 
            // tbCity
            // 
            this.tbCity.Location = new System.Drawing.Point(64, 72);
            this.tbCity.Name = "tbCity";
            this.tbCity.Size = new System.Drawing.Size(125, 21);
            this.tbCity.TabIndex = 13;
            // 
            // tbStreet
            // 
            this.tbStreet.Location = new System.Drawing.Point(64, 98);
            this.tbStreet.Name = "tbStreet";
            this.tbStreet.Size = new System.Drawing.Size(425, 21);
            this.tbStreet.TabIndex = 15;
            // 
            // tbZIPCode
            // 
            this.tbZIPCode.Location = new System.Drawing.Point(64, 46);
            this.tbZIPCode.Name = "tbZIPCode";
            this.tbZIPCode.Size = new System.Drawing.Size(85, 21);
            this.tbZIPCode.TabIndex = 11;
            // 
            // tbBuilding
            // 
            this.tbBuilding.Location = new System.Drawing.Point(249, 125);
            this.tbBuilding.Name = "tbBuilding";
            this.tbBuilding.Size = new System.Drawing.Size(42, 21);
            this.tbBuilding.TabIndex = 17;
            // 
            // tbHouse
            // 
            this.tbHouse.Location = new System.Drawing.Point(64, 125);
            this.tbHouse.Name = "tbHouse";
            this.tbHouse.Size = new System.Drawing.Size(42, 21);
            this.tbHouse.TabIndex = 16;
            // 
            // tbApartment
            // 
            this.tbApartment.Location = new System.Drawing.Point(447, 125);
            this.tbApartment.Name = "tbApartment";
            this.tbApartment.Size = new System.Drawing.Size(42, 21);
            this.tbApartment.TabIndex = 18;
            // 
            // lblIndex
            // 
            this.lblIndex.AutoSize = true;
            this.lblIndex.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblIndex.Location = new System.Drawing.Point(6, 49);
            this.lblIndex.Name = "lblIndex";
            this.lblIndex.Size = new System.Drawing.Size(55, 13);
            this.lblIndex.TabIndex = 8;
            this.lblIndex.Text = "Индекс:";
            // 
            // tbSettlement
            // 
            this.tbSettlement.Location = new System.Drawing.Point(319, 72);
            this.tbSettlement.Name = "tbSettlement";
            this.tbSettlement.Size = new System.Drawing.Size(170, 21);
            this.tbSettlement.TabIndex = 14;
            // 
            // gpbAddress
            // 
            this.gpbAddress.Controls.Add(this.lblApartment);
            this.gpbAddress.Controls.Add(this.lblBuilding);
            this.gpbAddress.Controls.Add(this.tbApartment);
            this.gpbAddress.Controls.Add(this.lblHouse);
            this.gpbAddress.Controls.Add(this.lblStreet);
            this.gpbAddress.Controls.Add(this.tbStreet);
            this.gpbAddress.Controls.Add(this.tbBuilding);
            this.gpbAddress.Controls.Add(this.tbSettlement);
            this.gpbAddress.Controls.Add(this.lblSettlement);
            this.gpbAddress.Controls.Add(this.tbHouse);
            this.gpbAddress.Controls.Add(this.lblCity);
            this.gpbAddress.Controls.Add(this.tbCity);
            this.gpbAddress.Controls.Add(this.lblDistrict);
            this.gpbAddress.Controls.Add(this.tbDistrict);
            this.gpbAddress.Controls.Add(this.lblState);
            this.gpbAddress.Controls.Add(this.cbState);
            this.gpbAddress.Controls.Add(this.lblIndex);
            this.gpbAddress.Controls.Add(this.tbZIPCode);
            this.gpbAddress.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.gpbAddress.Location = new System.Drawing.Point(2, 192);
            this.gpbAddress.Name = "gpbAddress";
            this.gpbAddress.Size = new System.Drawing.Size(498, 155);
            this.gpbAddress.TabIndex = 32;
            this.gpbAddress.TabStop = false;
            this.gpbAddress.Text = "Данные регистрации";
            // 
            // lblApartment
            // 
            this.lblApartment.AutoSize = true;
            this.lblApartment.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblApartment.Location = new System.Drawing.Point(367, 129);
            this.lblApartment.Name = "lblApartment";
            this.lblApartment.Size = new System.Drawing.Size(67, 13);
            this.lblApartment.TabIndex = 19;
            this.lblApartment.Text = "Квартира:";
            // 
            // lblBuilding
            // 
            this.lblBuilding.AutoSize = true;
            this.lblBuilding.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblBuilding.Location = new System.Drawing.Point(181, 129);
            this.lblBuilding.Name = "lblBuilding";
            this.lblBuilding.Size = new System.Drawing.Size(54, 13);
            this.lblBuilding.TabIndex = 18;
            this.lblBuilding.Text = "Корпус:";
            // 
            // lblHouse
            // 
            this.lblHouse.AutoSize = true;
            this.lblHouse.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblHouse.Location = new System.Drawing.Point(6, 129);
            this.lblHouse.Name = "lblHouse";
            this.lblHouse.Size = new System.Drawing.Size(34, 13);
            this.lblHouse.TabIndex = 17;
            this.lblHouse.Text = "Дом:";
            // 
            // lblStreet
            // 
            this.lblStreet.AutoSize = true;
            this.lblStreet.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblStreet.Location = new System.Drawing.Point(7, 101);
            this.lblStreet.Name = "lblStreet";
            this.lblStreet.Size = new System.Drawing.Size(49, 13);
            this.lblStreet.TabIndex = 16;
            this.lblStreet.Text = "Улица:";
            // 
            // lblSettlement
            // 
            this.lblSettlement.AutoSize = true;
            this.lblSettlement.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblSettlement.Location = new System.Drawing.Point(195, 75);
            this.lblSettlement.Name = "lblSettlement";
            this.lblSettlement.Size = new System.Drawing.Size(121, 13);
            this.lblSettlement.TabIndex = 15;
            this.lblSettlement.Text = "Населенный пункт:";
            // 
            // lblCity
            // 
            this.lblCity.AutoSize = true;
            this.lblCity.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblCity.Location = new System.Drawing.Point(6, 75);
            this.lblCity.Name = "lblCity";
            this.lblCity.Size = new System.Drawing.Size(47, 13);
            this.lblCity.TabIndex = 14;
            this.lblCity.Text = "Город:";
            // 
            // lblDistrict
            // 
            this.lblDistrict.AutoSize = true;
            this.lblDistrict.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblDistrict.Location = new System.Drawing.Point(155, 49);
            this.lblDistrict.Name = "lblDistrict";
            this.lblDistrict.Size = new System.Drawing.Size(47, 13);
            this.lblDistrict.TabIndex = 13;
            this.lblDistrict.Text = "Район:";
            // 
            // lblState
            // 
            this.lblState.AutoSize = true;
            this.lblState.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblState.Location = new System.Drawing.Point(6, 20);
            this.lblState.Name = "lblState";
            this.lblState.Size = new System.Drawing.Size(52, 13);
            this.lblState.TabIndex = 9;
            this.lblState.Text = "Регион:";
            // 
            // cbState
            // 
            this.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbState.FormattingEnabled = true;
            this.cbState.Location = new System.Drawing.Point(64, 17);
            this.cbState.MaxDropDownItems = 28;
            this.cbState.Name = "cbState";
            this.cbState.Size = new System.Drawing.Size(425, 21);
            this.cbState.TabIndex = 10;
            // 
            // cbRegistrationType
            // 
            this.cbRegistrationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbRegistrationType.FormattingEnabled = true;
            this.cbRegistrationType.Items.AddRange(new object[] {
            "ЮРИДИЧЕСКОЕ ЛИЦО",
            "ИНДИВИДУАЛЬНЫЙ ПРЕДПРИНИМАТЕЛЬ"});
            this.cbRegistrationType.Location = new System.Drawing.Point(100, 12);
            this.cbRegistrationType.MaxDropDownItems = 28;
            this.cbRegistrationType.Name = "cbRegistrationType";
            this.cbRegistrationType.Size = new System.Drawing.Size(284, 21);
            this.cbRegistrationType.TabIndex = 1;
            // 
            // lblRegistrationType
            // 
            this.lblRegistrationType.AutoSize = true;
            this.lblRegistrationType.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.lblRegistrationType.Location = new System.Drawing.Point(15, 15);
            this.lblRegistrationType.Name = "lblRegistrationType";
            this.lblRegistrationType.Size = new System.Drawing.Size(83, 13);
            this.lblRegistrationType.TabIndex = 15;
            this.lblRegistrationType.Text = "Тип юрлица:";
            // 
            // gpbIndividual
            // 
            this.gpbIndividual.Controls.Add(this.tbPhoneIndividual);
            this.gpbIndividual.Controls.Add(this.lblPhoneIndividual);
            this.gpbIndividual.Controls.Add(this.tbTaxBranchIndividual);
            this.gpbIndividual.Controls.Add(this.lblTaxBranchIndividual);
            this.gpbIndividual.Controls.Add(this.tbEmailIndividual);
            this.gpbIndividual.Controls.Add(this.lblEmailIndividual);
            this.gpbIndividual.Controls.Add(this.tbOGRNIndividual);
            this.gpbIndividual.Controls.Add(this.tbINNIndividual);
            this.gpbIndividual.Controls.Add(this.lblINNIndividual);
            this.gpbIndividual.Controls.Add(this.tbFullNameIndividual);
            this.gpbIndividual.Controls.Add(this.lblFullName);
            this.gpbIndividual.Controls.Add(this.lblOGRNIndividual);
            this.gpbIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.gpbIndividual.Location = new System.Drawing.Point(2, 39);
            this.gpbIndividual.Name = "gpbIndividual";
            this.gpbIndividual.Size = new System.Drawing.Size(498, 145);
            this.gpbIndividual.TabIndex = 7;
            this.gpbIndividual.TabStop = false;
            this.gpbIndividual.Text = "Данные по организации";
            // 
            // tbPhoneIndividual
            // 
            this.tbPhoneIndividual.Location = new System.Drawing.Point(330, 92);
            this.tbPhoneIndividual.Mask = "+7 (999) 000-0000";
            this.tbPhoneIndividual.Name = "tbPhoneIndividual";
            this.tbPhoneIndividual.Size = new System.Drawing.Size(159, 21);
            this.tbPhoneIndividual.TabIndex = 21;
            // 
            // lblPhoneIndividual
            // 
            this.lblPhoneIndividual.AutoSize = true;
            this.lblPhoneIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblPhoneIndividual.Location = new System.Drawing.Point(289, 94);
            this.lblPhoneIndividual.Name = "lblPhoneIndividual";
            this.lblPhoneIndividual.Size = new System.Drawing.Size(37, 13);
            this.lblPhoneIndividual.TabIndex = 20;
            this.lblPhoneIndividual.Text = "Тел.:";
            // 
            // tbTaxBranchIndividual
            // 
            this.tbTaxBranchIndividual.Location = new System.Drawing.Point(163, 92);
            this.tbTaxBranchIndividual.MaxLength = 4;
            this.tbTaxBranchIndividual.Name = "tbTaxBranchIndividual";
            this.tbTaxBranchIndividual.Size = new System.Drawing.Size(84, 21);
            this.tbTaxBranchIndividual.TabIndex = 6;
            // 
            // lblTaxBranchIndividual
            // 
            this.lblTaxBranchIndividual.AutoSize = true;
            this.lblTaxBranchIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblTaxBranchIndividual.Location = new System.Drawing.Point(8, 95);
            this.lblTaxBranchIndividual.Name = "lblTaxBranchIndividual";
            this.lblTaxBranchIndividual.Size = new System.Drawing.Size(149, 13);
            this.lblTaxBranchIndividual.TabIndex = 17;
            this.lblTaxBranchIndividual.Text = "Код налогового органа:";
            // 
            // tbEmailIndividual
            // 
            this.tbEmailIndividual.BackColor = System.Drawing.SystemColors.Window;
            this.tbEmailIndividual.Location = new System.Drawing.Point(98, 42);
            this.tbEmailIndividual.MaxLength = 45;
            this.tbEmailIndividual.Name = "tbEmailIndividual";
            this.tbEmailIndividual.Size = new System.Drawing.Size(391, 21);
            this.tbEmailIndividual.TabIndex = 3;
            // 
            // lblEmailIndividual
            // 
            this.lblEmailIndividual.AutoSize = true;
            this.lblEmailIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblEmailIndividual.Location = new System.Drawing.Point(8, 45);
            this.lblEmailIndividual.Name = "lblEmailIndividual";
            this.lblEmailIndividual.Size = new System.Drawing.Size(48, 13);
            this.lblEmailIndividual.TabIndex = 12;
            this.lblEmailIndividual.Text = "E-mail:";
            // 
            // tbOGRNIndividual
            // 
            this.tbOGRNIndividual.Location = new System.Drawing.Point(330, 67);
            this.tbOGRNIndividual.MaxLength = 15;
            this.tbOGRNIndividual.Name = "tbOGRNIndividual";
            this.tbOGRNIndividual.Size = new System.Drawing.Size(159, 21);
            this.tbOGRNIndividual.TabIndex = 5;
            // 
            // tbINNIndividual
            // 
            this.tbINNIndividual.Location = new System.Drawing.Point(98, 66);
            this.tbINNIndividual.MaxLength = 12;
            this.tbINNIndividual.Name = "tbINNIndividual";
            this.tbINNIndividual.Size = new System.Drawing.Size(149, 21);
            this.tbINNIndividual.TabIndex = 4;
            // 
            // lblINNIndividual
            // 
            this.lblINNIndividual.AutoSize = true;
            this.lblINNIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblINNIndividual.Location = new System.Drawing.Point(8, 69);
            this.lblINNIndividual.Name = "lblINNIndividual";
            this.lblINNIndividual.Size = new System.Drawing.Size(36, 13);
            this.lblINNIndividual.TabIndex = 8;
            this.lblINNIndividual.Text = "ИНН:";
            // 
            // tbFullNameIndividual
            // 
            this.tbFullNameIndividual.Location = new System.Drawing.Point(98, 16);
            this.tbFullNameIndividual.MaxLength = 254;
            this.tbFullNameIndividual.Name = "tbFullNameIndividual";
            this.tbFullNameIndividual.Size = new System.Drawing.Size(391, 21);
            this.tbFullNameIndividual.TabIndex = 2;
            // 
            // lblFullName
            // 
            this.lblFullName.AutoSize = true;
            this.lblFullName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblFullName.Location = new System.Drawing.Point(8, 19);
            this.lblFullName.Name = "lblFullName";
            this.lblFullName.Size = new System.Drawing.Size(87, 13);
            this.lblFullName.TabIndex = 2;
            this.lblFullName.Text = "Полные ФИО:";
            // 
            // lblOGRNIndividual
            // 
            this.lblOGRNIndividual.AutoSize = true;
            this.lblOGRNIndividual.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblOGRNIndividual.Location = new System.Drawing.Point(289, 69);
            this.lblOGRNIndividual.Name = "lblOGRNIndividual";
            this.lblOGRNIndividual.Size = new System.Drawing.Size(42, 13);
            this.lblOGRNIndividual.TabIndex = 1;
            this.lblOGRNIndividual.Text = "ОГРН:";
            // 
            // linkOffer
            // 
            this.linkOffer.AutoSize = true;
            this.linkOffer.Location = new System.Drawing.Point(119, 355);
            this.linkOffer.Name = "linkOffer";
            this.linkOffer.Size = new System.Drawing.Size(265, 13);
            this.linkOffer.TabIndex = 33;
            this.linkOffer.TabStop = true;
            this.linkOffer.Text = "Ознакомиться с Пользовательским соглашением";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(100)))), ((int)(((byte)(140)))));
            this.btnCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(20)))), ((int)(((byte)(52)))));
            this.btnCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(40)))), ((int)(((byte)(170)))));
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Location = new System.Drawing.Point(349, 374);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(151, 28);
            this.btnCancel.TabIndex = 41;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = false;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSave.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(100)))), ((int)(((byte)(140)))));
            this.btnSave.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(20)))), ((int)(((byte)(52)))));
            this.btnSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(14)))), ((int)(((byte)(40)))), ((int)(((byte)(170)))));
            this.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSave.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnSave.ForeColor = System.Drawing.Color.White;
            this.btnSave.Location = new System.Drawing.Point(2, 374);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(151, 28);
            this.btnSave.TabIndex = 40;
            this.btnSave.Text = "Сохранить";
            this.btnSave.UseVisualStyleBackColor = false;
            // 
            // CompanyRegistrationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(502, 404);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.linkOffer);
            this.Controls.Add(this.lblRegistrationType);
            this.Controls.Add(this.cbRegistrationType);
            this.Controls.Add(this.gpbAddress);
            this.Controls.Add(this.gpbCompany);
            this.Controls.Add(this.gpbIndividual);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.Name = "CompanyRegistrationForm";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Регистрация организации";
            this.gpbCompany.ResumeLayout(false);
            this.gpbCompany.PerformLayout();
            this.gpbAddress.ResumeLayout(false);
            this.gpbAddress.PerformLayout();
            this.gpbIndividual.ResumeLayout(false);
            this.gpbIndividual.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.ComboBox ComboRaion;
        private System.Windows.Forms.GroupBox gpbCompany;
        private System.Windows.Forms.Label lblCompanyName;
        private System.Windows.Forms.Label lblOGRNCompany;
        private System.Windows.Forms.TextBox tbOGRNCompany;
        private System.Windows.Forms.TextBox tbCompanyName;
        private System.Windows.Forms.TextBox tbDistrict;
        private System.Windows.Forms.TextBox tbCity;
        private System.Windows.Forms.TextBox tbStreet;
        private System.Windows.Forms.TextBox tbZIPCode;
        private System.Windows.Forms.TextBox tbBuilding;
        private System.Windows.Forms.TextBox tbHouse;
        private System.Windows.Forms.TextBox tbApartment;
        private System.Windows.Forms.Label lblIndex;
        private System.Windows.Forms.TextBox tbKPPCompany;
        private System.Windows.Forms.Label lblKPPCompany;
        private System.Windows.Forms.TextBox tbINNCompany;
        private System.Windows.Forms.Label lblINNCompany;
        private System.Windows.Forms.TextBox tbEmailCompany;
        private System.Windows.Forms.Label lblEmailCompany;
        private System.Windows.Forms.Label lblPhoneCompany;
        private System.Windows.Forms.TextBox tbSettlement;
        private System.Windows.Forms.GroupBox gpbAddress;
        private System.Windows.Forms.Label lblApartment;
        private System.Windows.Forms.Label lblState;
        private System.Windows.Forms.ComboBox cbState;
        private System.Windows.Forms.Label lblBuilding;
        private System.Windows.Forms.Label lblHouse;
        private System.Windows.Forms.Label lblStreet;
        private System.Windows.Forms.Label lblSettlement;
        private System.Windows.Forms.Label lblCity;
        private System.Windows.Forms.Label lblDistrict;
        private System.Windows.Forms.ComboBox cbRegistrationType;
        private System.Windows.Forms.Label lblRegistrationType;
        private System.Windows.Forms.GroupBox gpbIndividual;
        private System.Windows.Forms.TextBox tbEmailIndividual;
        private System.Windows.Forms.Label lblEmailIndividual;
        private System.Windows.Forms.TextBox tbOGRNIndividual;
        private System.Windows.Forms.TextBox tbINNIndividual;
        private System.Windows.Forms.Label lblINNIndividual;
        private System.Windows.Forms.TextBox tbFullNameIndividual;
        private System.Windows.Forms.Label lblFullName;
        private System.Windows.Forms.Label lblOGRNIndividual;
        private System.Windows.Forms.TextBox tbTaxBranchCompany;
        private System.Windows.Forms.Label lblTaxBranchCompany;
        private System.Windows.Forms.TextBox tbTaxBranchIndividual;
        private System.Windows.Forms.Label lblTaxBranchIndividual;
        private System.Windows.Forms.Label lblPhoneIndividual;
        private System.Windows.Forms.MaskedTextBox tbPhoneCompany;
        private System.Windows.Forms.MaskedTextBox tbPhoneIndividual;
        private System.Windows.Forms.LinkLabel linkOffer;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
    }
}
