/*
 * Builds its controls in code and sends every action through one EDIClientBase, whichever public
 * constructor supplied it. RefreshDocuments fills the documents field and the list view in the
 * same order, so a selected row index picks its DocumentModel, and Run hands that model to import,
 * accept or reject. Import reads the operator's file into Common.CurrentXML, then finds or inserts
 * partner and goods rows in the warehouse database and saves an operation of the type in
 * Common.SelectedOperType. Checking a code loads the certificate if needed and logs into CRPT on
 * each check.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;
using TelbebexUtilityCenter.Operations;
using WarehouseProEDIConnector.Client;
using WarehouseProEDIConnector.Enums;
using WarehouseProEDIConnector.Helpers;
using WarehouseProEDIConnector.Models.Data;
using WarehouseProEDIConnector.Models.Data.General;
using WarehouseProEDIConnector.Models.Data.XMLSerializer;
using WarehouseProRussianEDIConnector.Client;
using static Telbebex.Common.CommonModule;

namespace WarehouseProEDIConnector.Forms
{
    /// <summary>
    /// The documents of the operator's inbox (or of the exchange folder): each is read into the
    /// warehouse as a document of the chosen type (Common.SelectedOperType) with its seller as the
    /// partner and its goods, accepted or rejected at the operator; the folder is archived; a
    /// marking code is checked at CRPT.
    /// </summary>
    public class MainForm : Form
    {
        private readonly EDIClientBase client;
        /// <summary>
        /// Row i of lvDocuments shows documents[i]; the whole list is replaced on each refresh.
        /// </summary>
        private List<DocumentModel> documents = new List<DocumentModel>();

        private readonly DateTimePicker dtpFrom = new DateTimePicker { Name = "dtpFrom", Left = 8, Top = 8, Width = 110, Format = DateTimePickerFormat.Short };
        private readonly DateTimePicker dtpTo = new DateTimePicker { Name = "dtpTo", Left = 124, Top = 8, Width = 110, Format = DateTimePickerFormat.Short };
        private readonly ComboBox cbStatus = new ComboBox { Name = "cbStatus", Left = 240, Top = 8, Width = 110, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Button btnRefresh = new Button { Name = "btnRefresh", Text = "Обновить", Left = 356, Top = 7, Width = 90 };
        private readonly ListView lvDocuments = new ListView { Name = "lvDocuments", Left = 8, Top = 38, Width = 760, Height = 300, View = View.Details, FullRowSelect = true, MultiSelect = false, HideSelection = false };
        private readonly Button btnImport = new Button { Name = "btnImport", Text = "Загрузить", Left = 8, Top = 346, Width = 90 };
        private readonly Button btnAccept = new Button { Name = "btnAccept", Text = "Принять", Left = 104, Top = 346, Width = 90 };
        private readonly Button btnReject = new Button { Name = "btnReject", Text = "Отклонить", Left = 200, Top = 346, Width = 90 };
        private readonly TextBox tbReason = new TextBox { Name = "tbReason", Left = 296, Top = 347, Width = 200 };
        private readonly Button btnArchive = new Button { Name = "btnArchive", Text = "Архивировать", Left = 678, Top = 346, Width = 90 };
        private readonly TextBox tbCode = new TextBox { Name = "tbCode", Left = 8, Top = 378, Width = 300 };
        private readonly Button btnCheckCode = new Button { Name = "btnCheckCode", Text = "Проверить КМ", Left = 314, Top = 377, Width = 110 };
        private readonly Label lblStatus = new Label { Name = "lblStatus", Left = 8, Top = 408, Width = 760, Height = 40 };

        /// <summary>
        /// Both public constructors only cast their client to the base type and delegate to the
        /// private constructor.
        /// </summary>
        public MainForm(ref XMLClient client) : this((EDIClientBase)client)
        {
        }

        public MainForm(PlatformaClient client) : this((EDIClientBase)client)
        {
        }

        private MainForm(EDIClientBase client)
        {
            this.client = client;
            Text = client.ToString();
            ClientSize = new System.Drawing.Size(776, 456);
            StartPosition = FormStartPosition.CenterScreen;
            // The default range runs from 30 days ago to today; RefreshDocuments sends only the
            // date part of both pickers.
            dtpFrom.Value = DateTime.Today.AddDays(-30);
            // The items are the enum values themselves, so SelectedItem can be cast back to
            // EDocumentStatus in RefreshDocuments.
            foreach (EDocumentStatus status in Enum.GetValues(typeof(EDocumentStatus)))
                cbStatus.Items.Add(status);
            cbStatus.SelectedItem = EDocumentStatus.New;
            // Eight columns, matching the eight strings each row gets in RefreshDocuments.
            foreach (string column in new[] { "Номер", "Дата", "Продавец", "ИНН", "Сумма", "НДС", "Статус", "Тип" })
                lvDocuments.Columns.Add(column, 90);
            lvDocuments.Columns[2].Width = 200;
            Controls.AddRange(new Control[] { dtpFrom, dtpTo, cbStatus, btnRefresh, lvDocuments, btnImport, btnAccept, btnReject, tbReason, btnArchive, tbCode, btnCheckCode, lblStatus });
            btnRefresh.Click += (sender, e) => RefreshDocuments();
            btnImport.Click += (sender, e) => Run(doc => ImportDocument(doc));
            btnAccept.Click += (sender, e) => Run(doc => Report(client.AcceptDocument(doc.ID), "Документ принят"));
            btnReject.Click += (sender, e) => Run(doc => Report(client.RejectDocument(doc.ID, tbReason.Text), "Документ отклонён"));
            // Unlike the other actions, archiving does not go through Run, so it needs no selected
            // document; the list is reloaded afterwards.
            btnArchive.Click += (sender, e) => { client.ArchiveExchangeFolder(); RefreshDocuments(); };
            btnCheckCode.Click += (sender, e) => CheckCode();
            // The first list is requested once the form is on screen.
            Shown += (sender, e) => RefreshDocuments();
        }

        private void RefreshDocuments()
        {
            MethodResult result = client.GetAllDocumentsByEventsList((EDocumentStatus)cbStatus.SelectedItem, false, dtpFrom.Value.Date, dtpTo.Value.Date, false, 1, 100);
            lvDocuments.Items.Clear();
            // On failure the list becomes empty and the label shows the error instead of the
            // count.
            documents = result.Success ? (List<DocumentModel>)result.Result : new List<DocumentModel>();
            foreach (DocumentModel doc in documents)
                lvDocuments.Items.Add(new ListViewItem(new[] { doc.Acct, doc.Invoice?.Date, doc.Invoice?.Seller?.Person != null ? string.Join(" ", doc.Invoice.Seller.Person.Last, doc.Invoice.Seller.Person.First, doc.Invoice.Seller.Person.Middle) : doc.Invoice?.Seller?.Name?.ToString(),
                                                               doc.Invoice?.Seller?.Inn, doc.Invoice?.Sum?.ToString("0.00"), doc.Invoice?.Vat?.ToString("0.00"), doc.Status, doc.Type }));
            lblStatus.Text = result.Success ? "Документов: " + documents.Count : result.Error;
        }

        /// <summary>Runs the action on the selected document.</summary>
        private void Run(Func<DocumentModel, bool> action)
        {
            if (lvDocuments.SelectedIndices.Count == 0)
            {
                lblStatus.Text = "Не выбран документ";
                return;
            }
            try
            {
                // Only the first selected index is used; the bool the action returns is ignored
                // here.
                action(documents[lvDocuments.SelectedIndices[0]]);
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                // An exception from the action is logged and its message shown, and the handler
                // returns normally.
                lblStatus.Text = ex.Message;
            }
        }

        private bool Report(MethodResult result, string done)
        {
            lblStatus.Text = result.Success ? done : result.Error;
            // The label text is set on both paths; done is read only on success, so failure paths
            // pass null.
            return result.Success;
        }

        /// <summary>
        /// Reads the document's file, finds or adds its seller (by INN) and its goods (by code, else by
        /// name), and saves it into the warehouse at the default location.
        /// </summary>
        private bool ImportDocument(DocumentModel doc)
        {
            MethodResult read = client.ReadDocument(doc.ID);
            // The file is looked up by the DocumentID the read returns, not by doc.ID: an ID of
            // abc gives <exchange folder>\IN\abc.xml.
            string file = Common.ExchangeFolderIN + read.DocumentID + ".xml";
            // When the read failed with no error text, a not-found message naming doc.ID is shown
            // instead.
            if (!read.Success || !File.Exists(file))
                return Report(new MethodResult { Error = read.Error ?? "Документ " + doc.ID + " не найден" }, null);
            Common.CurrentXML = (RootClass)Common.DeserializeXML(typeof(RootClass), File.ReadAllText(file, Encoding.GetEncoding(1251)));
            // DeserializeXML returns null for text that is not a RootClass, so this also covers a
            // file of another schema.
            if (Common.CurrentXML == null)
                return Report(new MethodResult { Error = "Возникла ошибка при чтении схемы УПД: " + file }, null);
            SCompany seller = new SCompany();
            // The lookup fills seller by reference; if it leaves INN empty, INN, KPP and name are
            // taken from the invoice.
            client.GetInfoByContragent(ref seller, INN: doc.Invoice.Seller.Inn, KPP: doc.Invoice.Seller.Kpp ?? string.Empty);
            if (string.IsNullOrEmpty(seller.INN))
            {
                seller.INN = doc.Invoice.Seller.Inn;
                seller.KPP = doc.Invoice.Seller.Kpp;
                seller.CompanyName = doc.Invoice.Seller.Name?.ToString();
            }

            var db = GlobalData.WHPro.dbApp;
            // Partners are matched by INN stored in Bulstat; a missing one is inserted with INN as
            // both Code and Bulstat and KPP as TaxNo, and its ID is read back.
            object partnerID = db.ExecuteScalar("SELECT ID FROM partners WHERE Bulstat = ?", seller.INN);
            if (partnerID == null)
            {
                db.ExecuteNonQuery("INSERT INTO partners (Code, Company, City, Address, Bulstat, TaxNo) VALUES (?, ?, ?, ?, ?, ?)",
                                   seller.INN, seller.CompanyName, seller.Address.City ?? string.Empty, seller.Address.FullAddress ?? string.Empty, seller.INN, seller.KPP ?? string.Empty);
                partnerID = db.ExecuteScalar("SELECT ID FROM partners WHERE Bulstat = ?", seller.INN);
            }

            WarehouseProOperation operation;
            // CustomerOrder gives an order, CreditNote a refund, and any other value a delivery.
            switch (Common.SelectedOperType)
            {
                case MIOperation.CustomerOrder: operation = new OrderOperation(GlobalData.WHPro); break;
                case MIOperation.CreditNote: operation = new RefundOperation(GlobalData.WHPro); break;
                default: operation = new DeliveryOperation(GlobalData.WHPro); break;
            }
            operation.Init(new TPartner { ID = Convert.ToInt32(partnerID) }, new TObject { ID = (int)Common.SelectedObjectID });
            operation.DocDate = doc.Created;
            operation.Note = "ЭДО " + doc.Acct;
            // Lines come from the invoice table, else from the packing list details, else the list
            // is empty and the operation gets no lines.
            List<InvoiceItem> items = Common.CurrentXML.Document.InvoiceTable?.Items ?? Common.CurrentXML.Document.PackingList?.Details?.Items ?? new List<InvoiceItem>();
            List<int> goods = items.ConvertAll(GoodID);
            // The reload comes after every GoodID call, so goods inserted for this document are
            // already in the table when it is reloaded.
            GlobalData.WHPro.goods.Load(true);
            for (int i = 0; i < items.Count; i++)
                operation.AddByID(goods[i], items[i].Quantity, items[i].Price);
            if (!operation.Save())
                return Report(new MethodResult { Error = operation.InvalidData?.Message ?? "Документ не сохранён" }, null);
            return Report(new MethodResult { Success = true }, "Документ " + doc.Acct + " загружен: № " + operation.DocNumber);
        }

        /// <summary>The good of the line, added into the group and VAT group of the settings when new.</summary>
        private int GoodID(InvoiceItem item)
        {
            var db = GlobalData.WHPro.dbApp;
            string code = item.Details?.Code;
            // Only a line with no code is matched by name; a line with a code is matched by code
            // alone.
            object id = string.IsNullOrEmpty(code) ? db.ExecuteScalar("SELECT ID FROM goods WHERE Name = ?", item.Name)
                                                   : db.ExecuteScalar("SELECT ID FROM goods WHERE Code = ?", code);
            if (id == null)
            {
                // A new good gets the invoice name in both name columns, the line price as
                // purchase price, and the group and VAT index from the settings.
                db.ExecuteNonQuery("INSERT INTO goods (Code, Name, Name2, PriceIn, GroupID, TaxGroup) VALUES (?, ?, ?, ?, ?, ?)",
                                   code ?? string.Empty, item.Name, item.Name, item.Price, Common.SelectedGroupID, Common.VatIndex);
                // The new good's ID is taken as the largest ID in the table after the insert.
                id = db.ExecuteScalar("SELECT MAX(ID) FROM goods");
            }
            else if (Common.UpdateExisitingItemNames)
            {
                // With the setting on, a found good is renamed to the invoice's name in both name
                // columns.
                db.ExecuteNonQuery("UPDATE goods SET Name = ?, Name2 = ? WHERE ID = ?", item.Name, item.Name, id);
            }
            return Convert.ToInt32(id);
        }

        /// <summary>Asks CRPT what the marking code stands for: a pack (with its count), a unit, or nothing marked.</summary>
        private void CheckCode()
        {
            // The certificate is loaded on the first check that finds it missing; later checks
            // reuse it.
            if (!X509.Loaded)
                X509.Load();
            var crpt = new CRPTClient();
            // Each check makes a new CRPT client and logs in again; a failed login shows that
            // client's LastError.
            if (crpt.LogIn() != LoginState.Success)
            {
                lblStatus.Text = crpt.LastError;
                return;
            }
            MethodResult result = crpt.ReadDocument(tbCode.Text);
            // On success the Error field carries the detail text, shown after the Result.
            lblStatus.Text = result.Success ? result.Result + ": " + result.Error : result.Error;
        }
    }
}
