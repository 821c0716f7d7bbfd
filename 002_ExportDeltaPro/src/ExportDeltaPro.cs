/*
 * Builds accounting XML exports of sales, purchases and payments from the operations database.
 * Initialize sets up the property grid. StartWorking either exports once or starts a timer whose
 * ticks call ExportData. ExportData picks the VAT mode and, in automatic mode, the period, then
 * calls MSTExport. MSTExport queries documents, operations and payments and turns each invoice
 * group and each payment row into an accounting object with debit and credit details, collected in
 * one list. That list is then routed by doctype and opertype to up to three XmlTextWriter files,
 * and accounting.Output writes each entry.
 */
using System;
using System.Xml;
using System.Text;
using System.Data;
using System.Linq;
using System.Timers;
using System.Windows.Forms;
using System.Reflection;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers;

namespace ExportDeltaPro
{
    /// <summary>
    /// Holds the state that one export shares across methods. ExportType and the grid setup come
    /// from Initialize, vatconst and vatconstinv from ExportData, documentFilter from
    /// ParseSelectedDocuments, and the timer from Initialize and StartWorking. MSTExport reads
    /// ExportType and the VAT constants without setting them, so Initialize and ExportData must run
    /// before it. MSTExport and ExportData both also write back StartDate and EndDate, and
    /// MSTExport overwrites several StringOption settings during a run.
    /// </summary>
    public class ExportDeltaPro : DeviceServer
    {
        #region Declarations

        /// <summary>
        /// Returned by ToString, so it is also the key Initialize uses into
        /// GlobalData.GlobalTranslateManager for every label it replaces; changing it changes which
        /// translation table gets edited.
        /// </summary>
        public const string SERVER_TYPE_NAME = "DeltaPro Export";

        /// <summary>
        /// These three texts are both the item texts of ListViewOption4 and the substrings
        /// MSTExport looks for in OptionList4 to choose yesterday, the previous week or the
        /// previous month. An edit here therefore changes the display and the match together.
        /// </summary>
        public const string pastDay = "Предходния ден";
        public const string pastWeek = "Предходна седмица";
        public const string pastMonth = "Предходен месец";
        /// <summary>
        /// The purchases, sales and payments texts serve several roles. They are the items of
        /// ListViewOption, the substrings searched in OptionList to decide which files to open and
        /// which entries to route, and the fallback file names when StringOption21 to
        /// StringOption23 are blank.
        /// </summary>
        private const string purchases = "Доставки";
        private const string sales = "Продажби";
        private const string payments = "Плащания";

        /// <summary>
        /// One Accounting element of the export. MSTExport fills it and sets doctype for routing: 1
        /// for purchase documents, 2 for sales documents and cost entries, 3 for sales-side
        /// payments and 4 for purchase payments. Every string starts as an empty string, so Output
        /// can test emptiness to decide which child elements to write.
        /// </summary>
        public class accounting
        {
            /// <summary>
            /// Document reference written inside Accounting or inside ICA. Output writes it only
            /// when DocumentType is set, and then writes all three attributes even if Number or
            /// Date is empty.
            /// </summary>
            public class document
            {
                public string DocumentType;
                public string Number;
                public string Date;

                public document()
                {
                    DocumentType = "";
                    Number = "";
                    Date = "";
                }
            }

            /// <summary>
            /// Counterparty written as the Company child. Output skips it when Name is empty, and
            /// MSTExport already drops invoice groups whose company name is empty before building
            /// an entry.
            /// </summary>
            public class company
            {
                public string Name;
                public string ContactName;
                public string Bulstat;
                public string VatNumber;

                public company()
                {
                    Name = "";
                    ContactName = "";
                    Bulstat = "";
                    VatNumber = "";
                }
            }

            /// <summary>
            /// Quantity and price of the goods behind one detail. Output compares Quantity with the
            /// exact string "0", so the default leaves the element out, while a formatted zero such
            /// as "0.000" still writes it.
            /// </summary>
            public class accountmaterialdetail
            {
                public string ProductName;
                public string Price;
                public string Quantity;

                public accountmaterialdetail()
                {
                    ProductName = "";
                    Price = "0";
                    Quantity = "0";
                }
            }

            /// <summary>
            /// One debit or credit line. Amount is the text that gets written; amount is a running
            /// double that the merge code adds to before reformatting Amount. Counterparty, payment
            /// and cost lines set only Amount, and the balance check in MSTExport sums the Amount
            /// strings, so the two fields agree only where both are assigned.
            /// </summary>
            public class accountingdetail
            {
                public string AccountNumber;
                public string Amount;
                public string VatTerm;
                public string Direction;
                public double amount;
                public accountmaterialdetail AccountMaterialDetail;
                public accountingdetail()
                {
                    AccountNumber = "";
                    Amount = "0";
                    VatTerm = "";
                    Direction = "";
                    AccountMaterialDetail = new accountmaterialdetail();
                }
            }

            /// <summary>
            /// Block written as the ICA child. MSTExport fills it when the invoice group's m163
            /// value is 1, 2, 7 or 8. Output writes it only when ICAType is non-empty and adds
            /// OperationByVAT only when that field is non-empty.
            /// </summary>
            public class ica
            {
                public string ICAType;
                public string ViesMonth;
                public string Reference;
                public string Term;
                public string VATAmount;
                public string ICAType163a;
                public string OperationByVAT;
                public document Document;

                public ica()
                {
                    ICAType = "";
                    ViesMonth = "";
                    Reference = "";
                    Term = "";
                    VATAmount = "0";
                    ICAType163a = "";
                    OperationByVAT = "";
                    Document = new document();
                }

            }

            /// <summary>
            /// AccountingDate and ViesMonth both receive the invoice date for document entries and
            /// the payment date for payment entries. Number holds the invoice number for document
            /// entries and stays empty for payment and cost entries.
            /// </summary>
            public string AccountingDate;
            public string DueDate;
            public string Number;
            public string ViesMonth;
            public string Reference;
            public string OptionalReference;
            public string Term;
            public string Vies;
            public document Document;
            public company Company;
            public List<accountingdetail> AccountingDetails;
            public ica ICA;
            /// <summary>
            /// Output never writes doctype or opertype. They only steer the file routing and the
            /// lookups that merge entries in MSTExport.
            /// </summary>
            public int doctype;
            public int opertype;

            public accounting()
            {
                AccountingDate = "";
                DueDate = "";
                Number = "";
                ViesMonth = "";
                Reference = "";
                OptionalReference = "";
                Term = "";
                Vies = "";
                Document = new document();
                Company = new company();
                AccountingDetails = new List<accountingdetail>();
                ICA = new ica();
                doctype = 0;
                opertype = 0;
            }

            /// <summary>
            /// Writes this entry as one Accounting element: first its attributes in fixed order,
            /// then the optional Document, Company, AccountingDetails and ICA children. It writes
            /// inside whatever element the caller has open, which in MSTExport is the Accountings
            /// element of the matching file. It closes everything it opens, so entries can follow
            /// one another on the same writer.
            /// </summary>
            public void Output(XmlWriter writer)
            {
                // Apart from DueDate, every top-level attribute is written even when empty. Each
                // Accounting element therefore carries AccountingDate, Number, ViesMonth,
                // Reference, OptionalReference, Term and Vies.
                writer.WriteStartElement("Accounting");

                AddAttribute("AccountingDate", AccountingDate, writer);
                // DueDate is the one top-level attribute that may be absent. MSTExport sets it
                // only for purchase documents and purchase payments.
                if (!string.IsNullOrEmpty(DueDate))
                    AddAttribute("DueDate", DueDate, writer);
                AddAttribute("Number", Number, writer);
                AddAttribute("ViesMonth", ViesMonth, writer);
                AddAttribute("Reference", Reference, writer);
                AddAttribute("OptionalReference", OptionalReference, writer);
                AddAttribute("Term", Term, writer);
                AddAttribute("Vies", Vies, writer);

                if (!string.IsNullOrEmpty(Document.DocumentType))
                {
                    writer.WriteStartElement("Document");

                    AddAttribute("DocumentType", Document.DocumentType, writer);
                    AddAttribute("Number", Document.Number, writer);
                    AddAttribute("Date", Document.Date, writer);

                    writer.WriteEndElement();
                }

                if (!string.IsNullOrEmpty(Company.Name))
                {
                    writer.WriteStartElement("Company");

                    AddAttribute("Name", Company.Name, writer);
                    AddAttribute("ContactName", Company.ContactName, writer);
                    AddAttribute("Bulstat", Company.Bulstat, writer);
                    AddAttribute("VatNumber", Company.VatNumber, writer);

                    writer.WriteEndElement();
                }

                // Details are written in list order. The merge code in MSTExport removes a matched
                // detail and adds it back, so the most recently updated line comes last.
                if (AccountingDetails.Count > 0)
                {
                    writer.WriteStartElement("AccountingDetails");
                    foreach (accountingdetail AccDetail in AccountingDetails)
                    {
                        writer.WriteStartElement("AccountingDetail");

                        AddAttribute("AccountNumber", AccDetail.AccountNumber, writer);
                        AddAttribute("Amount", AccDetail.Amount, writer);
                        AddAttribute("Direction", AccDetail.Direction, writer);
                        AddAttribute("VatTerm", AccDetail.VatTerm, writer);

                        if (!AccDetail.AccountMaterialDetail.Quantity.Equals("0"))
                        {
                            writer.WriteStartElement("AccountingMaterialDetail");

                            AddAttribute("Quantity", AccDetail.AccountMaterialDetail.Quantity, writer);
                            AddAttribute("Price", AccDetail.AccountMaterialDetail.Price, writer);

                            writer.WriteEndElement();
                        }

                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }

                if (!string.IsNullOrEmpty(ICA.ICAType))
                {
                    writer.WriteStartElement("ICA");

                    AddAttribute("ICAType", ICA.ICAType, writer);
                    AddAttribute("ICAType163a", ICA.ICAType163a, writer);
                    AddAttribute("Reference", ICA.Reference, writer);
                    AddAttribute("Term", ICA.Term, writer);
                    AddAttribute("VATAmount", ICA.VATAmount, writer);
                    AddAttribute("ViesMonth", ICA.ViesMonth, writer);

                    if (!string.IsNullOrEmpty(ICA.OperationByVAT))
                        AddAttribute("OperationByVAT", ICA.OperationByVAT, writer);

                    if (!string.IsNullOrEmpty(ICA.Document.DocumentType))
                    {
                        writer.WriteStartElement("Document");

                        AddAttribute("DocumentType", ICA.Document.DocumentType, writer);
                        AddAttribute("Number", ICA.Document.Number, writer);
                        AddAttribute("Date", ICA.Document.Date, writer);

                        writer.WriteEndElement();
                    }

                    writer.WriteEndElement();
                }

                writer.WriteEndElement();
            }


            /// <summary>
            /// Writes one attribute through start, value and end calls; WriteValue escapes the
            /// text. It only works while the writer is inside a start tag, that is after
            /// WriteStartElement and before any child element or text.
            /// </summary>
            private void AddAttribute(string attrName, string attrValue, XmlWriter writer)
            {
                writer.WriteStartAttribute(attrName);
                writer.WriteValue(attrValue);
                writer.WriteEndAttribute();
            }

        }

        #endregion

        #region Constructor and Initialize


        /// <summary>
        /// Chosen in Initialize from the OptionList1 text. If neither item is selected, ExportType
        /// keeps its default value, the first member standard.
        /// </summary>
        enum exportType
        {
            standard,
            ex2021
        }

        public ExportDeltaPro() : base()
        {
            #region General

            // The numeric server type and the underscore flags are inherited settings. The
            // constructor fixes their starting values, and Initialize later changes several of
            // them, such as _StartDate, _EndDate and the _StringOption and _BoolOption flags,
            // according to the selected options.
            this.ServerTypeID = 384;
            this._FileType = false;
            this._AutoStart = true;
            this._BaudRate = false;
            this._Clients = true;
            this._DataBits = false;
            this._Enabled = true;
            this._Interface = true;
            this._Parity = false;
            this._Permission = true;
            this._PortNumber = false;
            this._RequestInterval = false;
            this._ServerId = true;
            this._ServerName = true;
            this._ServerType = true;
            this._Started = true;
            this._StopBit = false;
            this._SupportedInterfaces = false;
            this._ECRSerialNumber = false;
            this._Liter = true;
            this._Partner = true;
            this._Object = true;
            this._RecordId = false;
            this._DecimalPlaces = false;
            this._ServerEncoding = false;
            this._ServerPartner = false;
            this._IPAddress = false;
            this._IPPort = false;
            this._Company = false;
            this._DatabasePath = false;
            this._DocumentType = false;
            this._GoodsGroup = false;
            this._GoodsGroupList = false;
            this._GlobalExchangeFolder = true;
            this._SendDataInterval = false;
            this._GetDataInterval = true;
            this._StartTypeGetData = true;
            this._StartTypeSendData = false;
            this._AlternativeUnload = false;
            this._StartTime = true;
            this._TimeToGetData = true;
            this._TimeToSendData = false;
            this._OnlyTimeToGetData = true;
            this._OnlyTimeToSendData = false;
            this.LicenseRequired = true;
            this.ExtendedLicenseRequired = true;
            this._OptionList = true;
            this._OptionList1 = true;



            // Messages follow the parent of the current UI culture, so a specific culture such as
            // bg-BG matches "bg". The four checks are independent; for any other language the
            // message fields keep their empty initial values.
            if (System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() == "bg")
            {
                Culture = "BG";
                NoSupportServerMsg = "Тази функция работи само с бази данни тип MS SQL Server";
                Errormsg = "Възникнала е грешка, описание на грешката:";
                strAttention = "Внимание!";
            }

            if (System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() == "en")
            {
                Culture = "EN";
                NoSupportServerMsg = "This function work only with database type MS SQL Server";
                Errormsg = "An error has occurred, a description of the error:";
                strAttention = "Attention!";
            }

            if (System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() == "ru")
            {
                Culture = "RU";
                NoSupportServerMsg = "Эта функция работает только с базами данных MS SQL Server";
                Errormsg = "Произошла ошибка, описание ошибки:";
                strAttention = "Внимание!";
            }

            if (System.Threading.Thread.CurrentThread.CurrentUICulture.Parent.ToString() == "ro")
            {
                Culture = "RO";
                NoSupportServerMsg = "Această caracteristică funcționează numai cu baze de date MS SQL Server";
                Errormsg = "A apărut o eroare, descriere eroare:";
                strAttention = "Atenție!";
            }


            // Declares the document kinds, the interface, the goods id fields and the XML file
            // type that this server reports to its host.
            this.DocumentTypes = new List<MIOperation> { MIOperation.Despatch, MIOperation.Receipt };
            this.SupportedInterfaces = new List<Interfaces> { Interfaces.FilesAccess };
            this.SupportedDatabaseIDFields = new List<GoodIDFields> { GoodIDFields.ID, GoodIDFields.HandID, GoodIDFields.Code, GoodIDFields.BarCode1, GoodIDFields.BarCode2, GoodIDFields.StringID, GoodIDFields.StringHandID, GoodIDFields.StringCode,GoodIDFields.AlternativeCode, GoodIDFields.StringBarCode1, GoodIDFields.StringBarCode2, GoodIDFields.StringAlternativeCode };
            this.SetCulture();

            GlobalData.WHProInit(true);
            // AssemblyName.ToString gives the full display name, which includes version, culture
            // and public key token.
            this.AssemblyVersion = Assembly.GetExecutingAssembly().GetName().ToString();

            this.FileTypes = new List<TelbebexUtilityCenter.FileTypes> { TelbebexUtilityCenter.FileTypes.XML };
            #endregion
        }

        private static Encoding defString;

        private string OrderNumString = "";
        private string FromString = "";

        private System.Timers.Timer _myTimer;

        /// <summary>
        /// The Synchronized accessors lock on the instance. The setter detaches myTimer_Tick from
        /// the old timer before swapping in the new one, then attaches it to the new one. Replacing
        /// the timer in Initialize therefore leaves the old timer unable to start an export, and
        /// setting null only detaches.
        /// </summary>
        private System.Timers.Timer myTimer
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return this._myTimer;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (this._myTimer != null)
                {
                    this._myTimer.Elapsed -= new ElapsedEventHandler(this.myTimer_Tick);
                }

                this._myTimer = value;

                if (this._myTimer != null)
                {
                    // myTimer_Tick takes System.EventArgs. The ElapsedEventHandler conversion
                    // accepts it because delegate parameter types are contravariant.
                    this._myTimer.Elapsed += new ElapsedEventHandler(this.myTimer_Tick);
                }
            }
        }

        private System.Data.DataSet ds = new System.Data.DataSet();
        private System.Data.DataSet ds1 = new System.Data.DataSet();

        string Culture = "";

        string NoSupportServerMsg = "";
        string NoSupportMethod = "";
        string Errormsg = "";
        string StrOpertype = "";
        string strNoScript = "";
        string strAttention = "";
        string StrOfficialCharge = "";

        /// <summary>
        /// VAT mode switches for the SQL text. ExportData sets them before each MSTExport run, and
        /// they are always complementary: VATPrice on gives 0 and 1, off gives 1 and 0. In the
        /// queries ABS(1 - vatconstinv) is 1 only when prices exclude VAT, so VAT is then added to
        /// qtty times price. In the payment totals vatconst multiplies VAT directly.
        /// </summary>
        int vatconst = 0;
        int vatconstinv = 1;
        /// <summary>
        /// Holds the partner result of the last Companies section written. The purchases section
        /// runs the same query again and replaces the result.
        /// </summary>
        System.Data.DataSet dsP = new System.Data.DataSet();

        private short Opertype = -1;
        private double Amount;
        private bool IsExtended;
        private exportType ExportType;

        /// <summary>
        /// Cached object list and its source table. They persist across Initialize calls, so the
        /// objects query runs once per instance. If the query throws, objTable stays null and the
        /// next Initialize call tries again.
        /// </summary>
        private ListView lw5;
        private DataTable objTable;

        /// <summary>
        /// Rebuilds the property-grid metadata from the current settings: a new AttributesList, the
        /// option ListViews, the replaced labels and ExportType. Visibility flags are computed from
        /// the BoolOption and OptionList values at the time of the call, so a changed option shows
        /// its effect only after Initialize runs again. ExportType is set only here, and MSTExport
        /// branches on it throughout.
        /// </summary>
        public override void Initialize()
        {
            this.AttributesList = new List<TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes>();

            // Each call creates a fresh timer. The myTimer setter moves the Elapsed handler, so
            // only the newest timer can trigger exports.
            myTimer = new System.Timers.Timer();

            // The two item texts here are the strings tested in OptionList1 further down to choose
            // the export type. MultiSelect is off, so normally only one of them is chosen.
            GlobalData.ListViewOption1 = new ListView() { Items = { "Стандартен", "Експорт_2021" }, MultiSelect = false, Scrollable = true, Height = 200, View = View.List };
            // CheckBoxes and MultiSelect let any combination of the three file kinds be chosen.
            // MSTExport tests OptionList for each text separately when opening files and routing
            // entries.
            GlobalData.ListViewOption = new ListView() { Items = { sales, purchases, payments }, CheckBoxes = true, MultiSelect = true, Scrollable = true, Height = 200, View = View.List };

            #region Configuration

            // Each label is removed and then added under the same key, so the entry holds this
            // text whether or not it existed before. Every label below uses the same pair of
            // calls.
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList", "Експорт на:");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("UseEnter");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("UseEnter", "Автоматичен режим");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList1");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList1", "Тип на експорта");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList2");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList2", "Сметка – доставчици");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList3");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList3", "Сметка – клиенти");


            this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("UseEnter") { Order = 135, IsBrowsable = true, IsReadOnly = false, Category = "2.0." + GlobalData.TranslateManager.Localize("InfoExchangeRules") });
            // Automatic mode hides the manual start and end dates because ExportData derives them.
            // The flags are set again near the end of Initialize, where BoolOption5 can hide them
            // too.
            this._StartDate = !this.UseEnter;
            this._EndDate = !this.UseEnter;

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList4");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList4", "Период на експорта");

            // OptionList4 is offered only in automatic mode, matching MSTExport, which reads it
            // only when UseEnter is on.
            this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("OptionList4") { Order = 135, IsBrowsable = this.UseEnter, IsReadOnly = false, Category = "2.0." + GlobalData.TranslateManager.Localize("InfoExchangeRules") });
            // Each item is added with a key, a text and an image index. The texts are the pastDay,
            // pastWeek and pastMonth constants that MSTExport matches against OptionList4.
            GlobalData.ListViewOption4 = new ListView() { Items = { { "Day", pastDay, 1 }, { "Week", pastWeek, 2 }, { "Month", pastMonth, 3 } }, CheckBoxes = false, MultiSelect = false, View = View.List };

            #region OptionList5 изброяване на обекти тип списък с резултати от таблица обекти

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("OptionList5");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("OptionList5", "Списък обекти");
            AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("OptionList5") { Order = 135, IsBrowsable = true, IsReadOnly = false, Category = "2.0." + GlobalData.TranslateManager.Localize("InfoExchangeRules") });

            #region ObjectsTable

            if (lw5 == null)
            {
                lw5 = new ListView();
            }

            // The list is filled only while it is empty, so objects created after the first fill
            // are not offered by this instance.
            if (lw5.Items.Count < 1)
            {
                // A failed query is swallowed and leaves the list empty. When OptionList5 then
                // holds no names, MSTExport falls back to every object in the objects table.
                try
                {
                    if (objTable == null)
                    {
                        objTable = GlobalData.ExecuteDataset("SELECT ID, Name FROM objects").Tables[0];
                    }

                    // Each item shows the object's Name. MSTExport compares the selected texts
                    // with objects.name, not with the ID.
                    foreach (DataRow dr in objTable.Rows)
                        lw5.Items.Add(dr["Name"].ToString(), dr["ID"].ToString());

                }
                catch { }
            }

            lw5.CheckBoxes = true;
            lw5.MultiSelect = true;
            lw5.Scrollable = true;
            lw5.View = View.List;

            GlobalData.ListViewOption5 = lw5;

            #endregion

            #endregion

            #region Standard

            // Standard export takes goods accounts from goods fields and partner accounts from
            // StringOption0 and StringOption1. With BoolOption01 those two settings are filled in
            // MSTExport from a partner note chosen in OptionList2 and OptionList3. The underscore
            // flags below decide which settings the grid shows.
            if (this.OptionList1 != null && this.OptionList1.Contains("Стандартен"))
            {
                ExportType = exportType.standard;

                // StringOption0 and StringOption1 are hidden when BoolOption01 is on, because in
                // that mode MSTExport fills them from the partner notes.
                _StringOption0 = !this.BoolOption01;
                _StringOption1 = !this.BoolOption01;

                _StringOption2 = true;
                _StringOption3 = true;
                _StringOption4 = this.BoolOption2;
                _StringOption5 = this.BoolOption2;
                _StringOption6 = this.BoolOption2;
                _StringOption7 = this.BoolOption2;
                _StringOption8 = true;
                _StringOption9 = true;
                _GoodsIDField = true;
                _GoodsIDField1 = true;
                _BoolOption00 = true;
                _BoolOption01 = true;
                // Dependent options follow the option they refine. BoolOption02 follows
                // BoolOption1, BoolOption03 follows BoolOption00, and BoolOption4 follows
                // BoolOption0.
                _BoolOption02 = this.BoolOption1;
                _BoolOption03 = this.BoolOption00;
                _BoolOption0 = true;
                _BoolOption2 = true;
                _BoolOption1 = true;
                _BoolOption5 = true;
                _BoolOption3 = true;
                _BoolOption4 = this.BoolOption0;
                _BoolOption6 = true;
                _BoolOption9 = true;
                _OptionList2 = this.BoolOption01;
                _OptionList3 = this.BoolOption01;
                // With BoolOption1 off, BoolOption02 is forced off too. MSTExport therefore sees
                // BoolOption02 off whenever cost entries are not wanted.
                if (!this.BoolOption1)
                {
                    this.BoolOption02 = false;
                }

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("GoodsIDField3");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("GoodsIDField3", "Поле сметка за стоки по пакети");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption2");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption2", "Основания и забележки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption3");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption3", "Клиенти според плащанията");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption9");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption9", "Данни за Контрагента");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption8");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption8", "Стоки по пакети");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption01");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption01", "Разбивка на контрагенти");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption0");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption0", "Информация за стока");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption4");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption4", "Проверка за стоката");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption6");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption6", "Проверка плащания в брой");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption00");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption00", "Информация по обекти");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption03");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption03", "Информация по обекти от Код");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption1");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption1", "Изписване");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption02");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption02", "Проверка изписване");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption0");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption0", "Сметка - доставчици");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption1");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption1", "Сметка - клиенти");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption2");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption2", "Идентификатор подсметка");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption3");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption3", "Сметка разплащане");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption4");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption4", "Основание документи");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption5");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption5", "Основание разплащания");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption6");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption6", "Забележка документи");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption7");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption7", "Забележка разплащания");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption8");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption8", "ДДС покупки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption9");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption9", "ДДС продажби");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("GoodsIDField");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("GoodsIDField", "Сметка стоки (доставки) в поле");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("GoodsIDField1");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("GoodsIDField1", "Сметка стоки (продажби) в поле");


                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption01");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption01", "Плащане в брой");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption02");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption02", "Превод по сметка");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption03");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption03", "Дебитна/Кредитна карта");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption04");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption04", "Плащане чрез ваучер");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption05");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption05", "Вътрешни разчети");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption06");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption06", "Друг тип плащане 1");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption07");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption07", "Друг тип плащане 2");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption08");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption08", "Друг тип плащане 3");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption09");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption09", "Друг тип плащане 4");

                // With BoolOption01 on, the two note selectors and BoolOption02 are shown in place
                // of the fixed partner account settings StringOption0 and StringOption1.
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption01") { Order = 2102, IsBrowsable = true, IsReadOnly = false });
                if (this.BoolOption01)
                {
                    GlobalData.ListViewOption2 = new ListView() { Items = { "Забележка 1", "Забележка 2" }, MultiSelect = false, Scrollable = true, Height = 200, View = View.List };
                    this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("OptionList2") { Order = 2102, IsBrowsable = true, IsReadOnly = false });

                    GlobalData.ListViewOption3 = new ListView() { Items = { "Забележка 1", "Забележка 2" }, MultiSelect = false, Scrollable = true, Height = 200, View = View.List };
                    this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("OptionList3") { Order = 2102, IsBrowsable = true, IsReadOnly = false });

                    this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption02") { Order = 2103, IsBrowsable = true, IsReadOnly = false });
                }
                else
                {
                    this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption0") { Order = 2102, IsBrowsable = true, IsReadOnly = false });
                    this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption1") { Order = 2102, IsBrowsable = true, IsReadOnly = false });

                }

                // Order sets grid position. StringOption4 to StringOption7 follow BoolOption2 with
                // orders 9002 to 9005 and are browsable only when BoolOption2 is on.
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption3") { Order = 9100, IsBrowsable = true, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption2") { Order = 9001, IsBrowsable = true, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption4") { Order = 9002, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption5") { Order = 9003, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption6") { Order = 9004, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption7") { Order = 9005, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption8") { Order = 1005, IsBrowsable = true, IsReadOnly = false });
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("GoodsIDField3") { Order = 1005, IsBrowsable = this.BoolOption8, IsReadOnly = false });

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("AlternativeUnload");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("AlternativeUnload", "Обединение по име и номер");
                // AlternativeUnload has a different label and meaning in each export type. Here it
                // becomes BUStd in MSTExport, which matches invoice rows by company name instead
                // of partner id.
                this.AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("AlternativeUnload") { Order = 9003, IsBrowsable = true, IsReadOnly = false });
            }
            #endregion

            #region Експорт 2021

            // In the 2021 export, goods and partner accounts come from fixed settings chosen by
            // goods type and direction (StringOption10 to StringOption19). Payments are booked to
            // the account mapped from their payment type, and AlternativeUnload adds operations
            // that have no Documents row.
            if (this.OptionList1 != null && this.OptionList1.Contains("Експорт_2021"))
            {
                ExportType = exportType.ex2021;

                #region Invisible

                // As in the standard export, StringOption4 to StringOption7 are shown only with
                // BoolOption2.
                _StringOption4 = this.BoolOption2;
                _StringOption5 = this.BoolOption2;
                _StringOption6 = this.BoolOption2;
                _StringOption7 = this.BoolOption2;
                _StringOption8 = true;
                _StringOption9 = true;

                _BoolOption3 = true;
                _BoolOption4 = true;
                _BoolOption9 = true;
                _BoolOption2 = true;
                _BoolOption7 = true;
                _BoolOption1 = true;

                #endregion

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption7");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption7", "Плащане по фактури");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption1");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption1", "Изписване на стоки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption4");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption4", "Плащане тип фактура");

                // StringOption10 to StringOption19 hold the per-type goods accounts and the
                // partner settlement accounts that MSTExport picks for each row.
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption10") { IsBrowsable = true, IsReadOnly = false, Order = 997 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption11") { IsBrowsable = true, IsReadOnly = false, Order = 998 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption12") { IsBrowsable = true, IsReadOnly = false, Order = 991 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption13") { IsBrowsable = true, IsReadOnly = false, Order = 992 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption14") { IsBrowsable = true, IsReadOnly = false, Order = 993 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption15") { IsBrowsable = true, IsReadOnly = false, Order = 994 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption16") { IsBrowsable = true, IsReadOnly = false, Order = 995 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption17") { IsBrowsable = true, IsReadOnly = false, Order = 996 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption18") { IsBrowsable = true, IsReadOnly = false, Order = 999 });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption19") { IsBrowsable = true, IsReadOnly = false, Order = 999 });


                // In this mode BoolOption4 makes payment entries take the invoice-style document
                // type of their opertype instead of the fixed payment types.
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption4") { Order = 9000, IsBrowsable = true, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption2") { Order = 9001, IsBrowsable = true, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption4") { Order = 9002, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption5") { Order = 9003, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption6") { Order = 9004, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption7") { Order = 9005, IsBrowsable = this.BoolOption2, IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("AlternativeUnload") { Order = 9003, IsBrowsable = true, IsReadOnly = false });


                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("AlternativeUnload");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("AlternativeUnload", "Експорт на стокови разписки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption3");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption3", payments);

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption9");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption9", "Данни за Контрагента");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption2");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption2", "Основания и забележки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption12");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption12", "Сметка Доставки стоки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption13");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption13", "Сметка Продажби стоки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption14");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption14", "Сметка Доставка услуги");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption15");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption15", "Сметка Продажби услуги");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption16");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption16", "Сметка Доставка работа");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption17");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption17", "Сметка Продажби работа");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption18");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption18", "Разчет Доставчик");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption19");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption19", "Разчет Клиент");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption8");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption8", "ДДС покупки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption9");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption9", "ДДС продажби");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption01");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption01", "Плащане в брой");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption02");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption02", "Превод по сметка");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption03");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption03", "Дебитна/Кредитна карта");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption04");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption04", "Плащане чрез ваучер");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption05");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption05", "Електронни точки");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption06");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption06", "Друг тип плащане 1");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption07");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption07", "Друг тип плащане 2");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption08");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption08", "Друг тип плащане 3");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption09");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption09", "Друг тип плащане 4");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption10");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption10", "Сметка Доставки аванс");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption11");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption11", "Сметка Продажби аванс");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption4");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption4", "Основание документи");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption5");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption5", "Основание разплащания");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption6");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption6", "Забележка документи");

                GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption7");
                GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption7", "Забележка разплащания");

            }

            #endregion

            // GoodsIDField2 names the goods column holding the m163 code. MSTExport keeps only the
            // values 1, 2, 7 and 8 from it and treats any other value as empty.
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("GoodsIDField2");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("GoodsIDField2", "чл.163а/хляб и брашно");
            AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("GoodsIDField2") { IsBrowsable = true, IsReadOnly = false, Order = 1005 });

            #region Payments

            // Payment types are cached in GlobalData, so the query runs once for all users of
            // dtPTypes. Each row is a single text: the id padded to six digits, a space and the
            // name. For example, id 3 named N gives "000003 N".
            if (GlobalData.dtPTypes == null)
            {
                GlobalData.dtPTypes = GlobalData.ExecuteDataset("select right('000000' + cast(id as nvarchar),6) + ' ' + name from PaymentTypes order by id").Tables[0];
            }

            // Row position b, counting from 1, labels StringOption01, StringOption02 and so on
            // with that payment type. It replaces the fixed labels set above and shows the setting
            // only when BoolOption3 is on. PaymentString maps a payment type back to the same
            // position, so both rely on the same "order by id".
            int b = 0;
            foreach (DataRow dr in GlobalData.dtPTypes.Rows)
            {
                b++;

                if (GlobalData.dtPTypes.Rows.Count > 0)
                {
                    GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption" + b.ToString("00"));
                    GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption" + b.ToString("00"), dr[0].ToString());

                    AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption" + b.ToString("00")) { Order = 906, IsBrowsable = this.BoolOption3, IsReadOnly = false });
                }
            }

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption21");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption21", "Файл продажби");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption22");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption22", "Файл доставки");

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("StringOption23");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("StringOption23", "Файл плащания");
            #endregion

            // The file-name settings are shown only for the file kinds checked in OptionList. With
            // OptionList null, none of them is added.
            if (this.OptionList != null)
            {
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption21") { Order = 60, IsBrowsable = this.OptionList.Contains(sales), IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption22") { Order = 60, IsBrowsable = this.OptionList.Contains(purchases), IsReadOnly = false });
                AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("StringOption23") { Order = 60, IsBrowsable = this.OptionList.Contains(payments), IsReadOnly = false });
            }

            #region Documents

            GlobalData.GlobalTranslateManager[this.ToString()].bg.Remove("BoolOption5");
            GlobalData.GlobalTranslateManager[this.ToString()].bg.Add("BoolOption5", "Документи по избор");

            // BoolOption5 exports the documents listed in SelectedDocuments instead of a date
            // range, so the manual dates are hidden when it is on.
            AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("BoolOption5") { IsBrowsable = true, IsReadOnly = false, Order = 3000 });
            AttributesList.Add(new TelbebexUtilityCenter.PropertyGridExt.PropertyAttributes("SelectedDocuments") { IsBrowsable = this.BoolOption5, IsReadOnly = false, Order = 3000 });

            this._StartDate = !this.BoolOption5 && !this.UseEnter;
            this._EndDate = !this.BoolOption5 && !this.UseEnter;

            #endregion

            #endregion
        }
        #endregion

        #region Methods

        string documentFilter = "";

        /// <summary>
        /// Runs on each timer tick. ByTimer exports on every tick. ByTime and ByDateTime poll once
        /// a second (StartWorking sets 1000 ms) and export only when the current time, formatted to
        /// the second, equals TimeToGetData; ByTime compares the time of day only, ByDateTime the
        /// date as well. Any exception logs the message, stops the server and sets the Error state.
        /// </summary>
        private void myTimer_Tick(object sender, System.EventArgs e)
        {
            try
            {
                switch (this.StartTypeGetData)
                {
                    case StartTypes.ByTimer:
                        ExportData();
                        break;
                    case StartTypes.ByTime:
                        if (DateTime.Now.ToString("HH:mm:ss") == this.TimeToGetData.ToString("HH:mm:ss"))
                        {
                            ExportData();
                        }
                        break;
                    case StartTypes.ByDateTime:
                        if (DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") == this.TimeToGetData.ToString("dd/MM/yyyy HH:mm:ss"))
                        {
                            ExportData();
                        }
                        break;
                }
                GC.Collect();
            }
            catch (System.Exception exc)
            {
                Logger.RegisterMessage(this, exc.Message);
                this.ServerMessage = "Error:\r\n" + exc.ToString();
                base.StopWorking();
                this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
            }
            GC.Collect();
        }
        /// <summary>
        /// Fills empty sub-account parts with StringOption2. An account without "/" is returned
        /// unchanged. Otherwise empty parts in positions 1 to 6 are replaced and the parts are
        /// joined again with "/". For example, with StringOption2 "X", "702//" splits into "702",
        /// "", "" and returns "702/X/X". Part 0 and parts beyond position 6 are never replaced.
        /// </summary>
        private string AddSubAccounts(string Account)
        {
            string resstr = "";

            if (!Account.Contains("/"))
            {
                return Account;
            }

            string[] Accountnum = Account.Split('/');

            if (Accountnum.Length > 1 && Accountnum[1] == "")
            {
                Accountnum[1] = this.StringOption2;
            }
            if (Accountnum.Length > 2 && Accountnum[2] == "")
            {
                Accountnum[2] = this.StringOption2;
            }
            if (Accountnum.Length > 3 && Accountnum[3] == "")
            {
                Accountnum[3] = this.StringOption2;
            }
            if (Accountnum.Length > 4 && Accountnum[4] == "")
            {
                Accountnum[4] = this.StringOption2;
            }
            if (Accountnum.Length > 5 && Accountnum[5] == "")
            {
                Accountnum[5] = this.StringOption2;
            }
            if (Accountnum.Length > 6 && Accountnum[6] == "")
            {
                Accountnum[6] = this.StringOption2;
            }

            // Appends each part followed by "/" and then trims the final slash, which gives the
            // same text as joining the parts with "/".
            for (int i = 0; i <= Accountnum.Length - 1; i++)
            {
                if (i == 0)
                {
                    resstr = Accountnum[i] + "/";
                }
                else
                {
                    resstr = resstr + Accountnum[i] + "/";
                }
            }

            resstr = resstr.Substring(0, resstr.Length - 1);
            return resstr;
        }

        /// <summary>
        /// Turns SelectedDocuments into the SQL condition stored in documentFilter. Entries are
        /// separated by ";", and each must be "opertype-acct" with both parts parsing as long;
        /// other entries are dropped. For example, "2-15;26-4;x" gives an o.id in (...) condition
        /// over (opertype = 2 AND acct = 15) OR (opertype = 26 AND acct = 4).
        /// </summary>
        void ParseSelectedDocuments()
        {
            List<string> selDocs = new List<string>(SelectedDocuments.Split(';'));
            List<string> jsonDocs = new List<string>();
            for (int i = 0; i < selDocs.Count; i++)
            {
                string[] doc = selDocs[i].Split('-');
                long docOpertype;
                long docAcct;
                if (doc.Length == 2 && long.TryParse(doc[0], out docOpertype) && long.TryParse(doc[1], out docAcct))
                {
                    jsonDocs.Add(" (opertype = " + docOpertype + " AND acct = " + docAcct + ") ");
                }
            }

            documentFilter = " o.id in (select id from operations where " + string.Join(" OR ", jsonDocs.ToArray()) + ") ";
        }
        /// <summary>
        /// Runs one export. It builds the goods and object expressions, reads invoice rows into
        /// dtable and payment rows into dtable1, converts them into accounting entries in resAcc,
        /// and writes the files chosen in OptionList. The period comes from StartDate and EndDate
        /// unless automatic mode or selected documents override it, and the method ends by calling
        /// StopWorking itself.
        /// </summary>
        void MSTExport()
        {
            // Amounts are written with two decimals (rnString). The SQL sums round to RoundNumber
            // * 5, that is 10 decimals, so rounding to cents happens only when amounts are turned
            // into text.
            short RoundNumber = 2;
            string rnString = "0.00";

            // AlternativeUnload has one meaning per export type. BUExt adds operations without a
            // Documents row in the 2021 export, and BUStd groups standard rows by company name
            // instead of partner id.
            bool BUExt = this.AlternativeUnload && ExportType == exportType.ex2021;
            bool BUStd = this.AlternativeUnload && ExportType == exportType.standard;

            // m163 and packets start as column expressions for the query. Inside the row loop,
            // m163 is reused to hold each group's m163 value.
            string g = "g.";
            string m163 = g + GoodsIDField2.ToString();
            string packets = g + GoodsIDField3.ToString();

            ParseSelectedDocuments();

            #region Get Data

            // payment_doc lists the payment keys already booked. resAcc collects every entry in
            // the order it will be written.
            List<String> payment_doc = new List<string>();
            List<accounting> resAcc = new List<accounting>();

            // goodacct and goodname are plain column references used in GROUP BY. goodacct2 and
            // goodname2 are the selected expressions, which BoolOption00 may wrap in REPLACE. The
            // query returns goodname2 (from GoodsIDField1) as GoodAccount and goodacct2 (from
            // GoodsIDField) as GoodAccount2; the row loop uses GoodAccount2 for purchases and
            // GoodAccount for sales.
            string val = "g.";
            string goodacct = val + GoodsIDField.ToString();
            val = "g.";
            string goodname = val + GoodsIDField1.ToString();
            val = "g.";
            string goodacct2 = val + GoodsIDField.ToString();
            val = "g.";
            string goodname2 = val + GoodsIDField1.ToString();

            // Builds the IN list of selected object names, doubling any quotes and starting with
            // an empty-string item. For example, "Shop A;Shop B" gives '','Shop A','Shop B'. With
            // no names, OptionList5 splits into one empty item, the list is exactly '','', and it
            // is replaced by a subquery of all object names.
            string[] objectList = OptionList5.Split(';');
            string objList = "''";
            foreach (string object_ in objectList)
            {
                objList += ",'" + object_.Replace("'", "''") + "'";
            }
            if (objList.Equals("'',''"))
            {
                objList = "select name from objects";
            }


            // With BoolOption00, the letter A in the account text is replaced by the row's object
            // id, or with BoolOption03 by that object's code. For example, "702/A" for object 5
            // becomes "702/5". Only the selected expressions change; GROUP BY still lists the raw
            // columns plus o.ObjectID.
            if (BoolOption00)
            {
                val = " REPLACE(g.";
                goodacct2 = val + GoodsIDField.ToString() + ",'A', o.ObjectID) ";
                val = " REPLACE(g.";
                goodname2 = val + GoodsIDField1.ToString() + ",'A', o.ObjectID) ";

                if (BoolOption03)
                {
                    val = " REPLACE(g.";
                    goodacct2 = val + GoodsIDField.ToString() + ",'A', (select code from objects where id = o.ObjectID)) ";
                    val = " REPLACE(g.";
                    goodname2 = val + GoodsIDField1.ToString() + ",'A', (select code from objects where id = o.ObjectID)) ";
                }
            }


            // In automatic mode, the relative period in OptionList4 overrides the dates ExportData
            // has just set.
            if (this.UseEnter && !string.IsNullOrEmpty(this.OptionList4))
            {
                if (this.OptionList4.Contains(pastDay))
                {
                    // Past day: yesterday is both the start and the end.
                    StartDate = DateTime.Now.AddDays(-1);
                    EndDate = DateTime.Now.AddDays(-1);
                }
                if (this.OptionList4.Contains(pastWeek))
                {
                    // Past week: step back DayOfWeek days (Sunday is 0) and six more, then add six
                    // for the end. Run on a Wednesday, this gives Monday to Sunday of the previous
                    // week. Run on a Sunday, it gives the Monday six days earlier up to that same
                    // Sunday.
                    StartDate = DateTime.Now.AddDays(-1 * (int)DateTime.Now.DayOfWeek).AddDays(-6);
                    EndDate = Convert.ToDateTime(StartDate).AddDays(6);
                }
                if (this.OptionList4.Contains(pastMonth))
                {
                    // Past month: the first day of the previous month up to the day before the
                    // first of the current month, that is the whole previous month.
                    StartDate = DateTime.Parse(DateTime.Now.AddMonths(-1).ToString("yyyy-MM-01"));
                    EndDate = DateTime.Parse(DateTime.Now.ToString("yyyy-MM-01")).AddDays(-1);
                }
            }


            // Documents filter: the listed opertypes with invoice dates from StartDate to EndDate,
            // both written as yyyy-MM-dd text.
            string query = " where (d.opertype in (2,16,26,27,1,37,38) or (d.opertype=37 and d.documenttype=109)) And d.invoicedate>='" + StartDate.ToString("yyyy-MM-dd") + "' and d.invoicedate<='" + EndDate.ToString("yyyy-MM-dd") + "' ";

            // Same opertypes and dates for operations. The union part uses this filter to pick up
            // operations without a document.
            string filter = " where (o.opertype in (2,16,26,27,1,37,38)) And o.date>='" + StartDate.ToString("yyyy-MM-dd") + "' and o.date<='" + EndDate.ToString("yyyy-MM-dd") + "' ";

            // Selected documents replace the whole WHERE clause of the invoice query, so its date
            // range is ignored. The payment query and the Companies query still use StartDate and
            // EndDate.
            if (this.BoolOption5 && !string.IsNullOrEmpty(this.SelectedDocuments))
            {
                query = " where " + this.documentFilter;
            }

            // Extra columns for goods type, prices and quantity. The second copy goes into GROUP
            // BY so every selected column is grouped.
            string query1DC = "g.name2, g.type, o.priceout, o.pricein, o.qtty, ";
            string query2DC = ",g.name2, g.type , o.priceout, o.pricein, o.qtty ";



            // Only codes 1, 2, 7 and 8 of the m163 column are kept. Any other value becomes an
            // empty string, which later means no ICA block.
            string m163text = "(case (" + m163 + ") when '1' then '1' when '2' then '2' when '7' then '7' when '8' then '8' else '' end)";

            // When GoodsIDField2 is set to NoValue, the m163 column becomes the constant ' '. The
            // replacements made after the query is assembled then drop ", ' '" from GROUP BY and
            // ORDER BY, where SQL Server does not accept a constant, while the select list keeps
            // it as m163.
            m163text = (m163text.Contains("(g.NoValue)") ? "' '" : m163text);

            // Union part for BUExt: operations of the listed opertypes that have no Documents row.
            // Each gets a made-up invoice number from the two-digit opertype and the ten-digit
            // acct; for example, opertype 2 and acct 153 give "020000000153". Its reason is empty
            // and its PaymentType is 1. The row loop recognises such numbers and sets DocumentType
            // "6".
            string unionExt = "" +
                                   " UNION select (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) as invoicenumber, convert(nvarchar(10),o.date,20) as invoicedate,REPLACE(p.company2, '''','') as Company,p.mol2 as mol,p.bulstat, p.taxno, " +
                                   string.Format("(round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty),{1}) - round(sum(o.qtty*o.vatout),{2})) as SumOut,", vatconstinv, RoundNumber * 5, RoundNumber * 5) +
                                   string.Format("(round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty),{1}) - round(sum(o.qtty*o.vatin),{2})) as SumIn,", vatconstinv, RoundNumber * 5, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.vatout),{0}) as VatOut,", RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.vatin),{0}) as VatIn, ", RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty),{1}) as SumOutWithVat, ", vatconstinv, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty),{1}) as SumInWithVat, ", vatconstinv, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueOutWithVat], ", vatconstinv, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueInWithVat], ", vatconstinv, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.priceout-(ABS(1 - {0}))*o.vatout*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueOut], ", vatconst, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.pricein-(ABS(1 - {0}))*o.vatin*o.qtty)/o.CurrencyRate,{1}3) as [CurrencyValueIn], curr.currency,o.CurrencyRate,", vatconst, RoundNumber) +
                                   "o.opertype as Opertype,'' as reason, '' as description, " + goodname2 + " as GoodAccount, 1 as PaymentType, o.note as note,min(o.date) as odate, " + goodacct2 + " as GoodAccount2,  " + m163text + "  as m163, " + packets + " as packets, p.Note1, p.Note2, o.partnerid, o.sign, o.goodid, o.acct, " + query1DC + " (select (case (v.vatvalue) when 20 then 7 when 9 then 11 when 0 then 12 else 7 end) from VATGroups v where g.TaxGroup = v.ID) as vatterm " +
                               "from operations o left join goods g on o.goodid=g.id " +
                               "left join currencies curr on o.CurrencyID=curr.id " +
                               "left join partners p on o.partnerid=p.id " +
                               "left join objects ob on o.objectid=ob.id " +
                               filter +
                               " and ob.name in (" + objList + ") and o.qtty is not null and (right('00' + cast(o.operType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) not in (select (right('00' + cast(OperType as nvarchar), 2) + right('0000000000' + cast(acct as nvarchar),10)) from Documents) " +
                               "group by " + goodname + "," + goodacct + ",o.note, o.date," +
                               "p.company2,o.partnerid,o.sign,p.bulstat,p.taxno,p.mol2,o.OperType,curr.currency,o.CurrencyRate,o.ObjectID,p.Note1,p.Note2,o.goodid, o.acct, " + m163text + ","+ packets + ",g.TaxGroup " + query2DC + " " +
                               "order by invoicenumber, invoicedate, company, o.partnerid, " + m163text;

            // Main invoice query, with one row per document, goods account, partner, goods and
            // m163 code. With qtty 2, priceout 10, vatout 2 and prices excluding VAT it gives
            // SumOutWithVat 24, VatOut 4 and SumOut 20; with VAT-inclusive prices, priceout 12
            // gives the same figures. vatterm maps the VAT group rate 20 to 7, 9 to 11, 0 to 12
            // and any other rate to 7.
            string q1str = "select cast(d.invoicenumber as nvarchar) as invoicenumber, convert(nvarchar(10),d.invoicedate,20) as invoicedate,REPLACE(p.company2, '''','') as Company,p.mol2 as mol,p.bulstat, p.taxno, " +
                                   string.Format("(round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty),{1}) - round(sum(o.qtty*o.vatout),{2})) as SumOut,", vatconstinv, RoundNumber * 5, RoundNumber * 5) +
                                   string.Format("(round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty),{1}) - round(sum(o.qtty*o.vatin),{2})) as SumIn,", vatconstinv, RoundNumber * 5, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.vatout),{0}) as VatOut,", RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.vatin),{0}) as VatIn, ", RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty),{1}) as SumOutWithVat, ", vatconstinv, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty),{1}) as SumInWithVat, ", vatconstinv, RoundNumber * 5) +
                                   string.Format("round(sum(o.qtty*o.priceout+(ABS(1 - {0}))*o.vatout*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueOutWithVat], ", vatconstinv, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.pricein+(ABS(1 - {0}))*o.vatin*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueInWithVat], ", vatconstinv, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.priceout-(ABS(1 - {0}))*o.vatout*o.qtty)/o.CurrencyRate,{1}) as [CurrencyValueOut], ", vatconst, RoundNumber) +
                                   string.Format("round(sum(o.qtty*o.pricein-(ABS(1 - {0}))*o.vatin*o.qtty)/o.CurrencyRate,{1}3) as [CurrencyValueIn], curr.currency,o.CurrencyRate,", vatconst, RoundNumber) +
                                   "d.opertype as Opertype,ltrim(rtrim(d.reason)) as reason,d.Description, " + goodname2 + " as GoodAccount, d.paymenttype as PaymentType, o.note as note,min(o.date) as odate, " + goodacct2 + " as GoodAccount2,  " + m163text + "  as m163, " + packets + " as packets, p.Note1, p.Note2, o.partnerid, o.sign, o.goodid, o.acct, " + query1DC + " (select (case (v.vatvalue) when 20 then 7 when 9 then 11 when 0 then 12 else 7 end) from VATGroups v where g.TaxGroup = v.ID) as vatterm " +
                               "from Documents d left join operations o on (d.opertype=o.opertype and d.acct=o.acct) " +
                               "left join goods g on o.goodid=g.id " +
                               "left join currencies curr on o.CurrencyID=curr.id " +
                               "left join partners p on o.partnerid=p.id " +
                               "left join objects ob on o.objectid=ob.id " +
                               query +
                               " and ob.name in (" + objList + ") and o.qtty is not null " +
                               "group by " + goodname + "," + goodacct + ", d.paymenttype,o.note, o.date, " +
                               "d.invoicenumber,d.invoicedate,p.company2,o.partnerid, o.sign, p.bulstat,p.taxno,p.mol2,d.OperType,curr.currency,o.CurrencyRate,ltrim(rtrim(d.reason)),d.Description,o.ObjectID,p.Note1,p.Note2,o.goodid, o.acct, " + m163text + "," + packets + ",g.TaxGroup " +query2DC + " " ;

            // With BUExt, the union brings its own ORDER BY, which sorts the combined rows;
            // otherwise the same ORDER BY is added here. Sorting by invoice number, date, company,
            // partner and m163 keeps each group's rows together, and the row loop relies on that.
            if (BUExt)
            {
                q1str += unionExt;
            }
            else
            {
                q1str += "order by invoicenumber, invoicedate, company, o.partnerid, " + m163text;
            }
            // Column names set to NoValue become g.ID, and ", ' '" is cut from the grouping and
            // ordering lists.
            q1str = q1str.Replace("g.NoValue", "g.ID");
            q1str = q1str.Replace(", ' '", "");

            // dtable holds all invoice rows, already grouped and sorted. An empty result still
            // writes the chosen files, just with no document entries.
            DataTable dtable = GlobalData.ExecuteDataset(q1str).Tables[0];

            // Payment mode filter for the standard payment query: 1 by default, or -1 with
            // BoolOption6 in the standard export.
            string xPType = "1";

            if (this.BoolOption6 && ExportType == exportType.standard)
            {
                xPType = "-1";
            }

            string q2 = "";

            string q3str = "";
            // In the 2021 export with BoolOption7, each document in the period gives one payment
            // row whose PQtty is the document total. Otherwise each payment of a document in the
            // period gives a row with its own amount.
            if (ExportType == exportType.ex2021 && BoolOption7)
            {
                if (this.BoolOption7)
                {
                    // PQtty sums the document's operations at PriceIn for opertypes 1, 37 and 38
                    // and at PriceOut for the others. It adds vatout only when vatconst is 1 and
                    // negates opertypes 27 and 38. For example, qtty 3 at PriceOut 5 with vatout 1
                    // and prices excluding VAT gives 18.
                    q2 = "SELECT distinct ROW_NUMBER() OVER (ORDER BY invoiceNumber) rownumber, cast(d.invoicenumber as nvarchar) as invoicenumber, convert(nvarchar(10), d.InvoiceDate,20) as invoicedate, d.PaymentType AS PType, (select isnull(SUM(case opertype when 1 then ISNULL((Qtty * (PriceIn + vatout *{0})),0) when 37 then ISNULL((Qtty * (PriceIn + vatout *{1})),0) when 27 then - 1 * ISNULL((Qtty * (PriceOut + vatout *{2})),0) when 38 then - 1 * ISNULL((Qtty * (PriceIn + vatout *{3})),0) else ISNULL((Qtty * (PriceOut + vatout *{4})),0) end),0) from operations where operations.acct = d.acct and operations.opertype = d.opertype) AS PQtty, convert(nvarchar(10), d.InvoiceDate,20) as PDate, d.opertype, isnull((select top 1 partnerid from operations where acct = d.acct and opertype = d.opertype),0) as partnerid, d.acct FROM Documents d WHERE d.invoicedate>='" + this.StartDate.ToString("yyyy-MM-dd") + "' and d.invoicedate<='" + this.EndDate.ToString("yyyy-MM-dd") + "'  group by d.InvoiceNumber, d.Invoicedate, d.opertype, d.acct, d.PaymentType";
                    // All five placeholders take vatconst.
                    q2 = string.Format(q2, vatconst, vatconst, vatconst, vatconst, vatconst);

                    // Union part for BUExt: mode 1 payments dated in the period for operations
                    // without a Documents row. They are numbered the same made-up way as in
                    // unionExt, so the invoice and payment entries carry matching numbers.
                    q3str = " UNION SELECT distinct ROW_NUMBER() OVER (ORDER BY (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10))) rownumber, (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) as invoicenumber, convert(nvarchar(10),o.date,20) as invoicedate, ISNULL(min(p.Type),0) AS PType, (select isnull(SUM(case payments.opertype when 27 then -1 * ISNULL((payments.Qtty),0)  when 38 then -1 * ISNULL((payments.Qtty),0) else ISNULL((payments.Qtty),0) end),0) from payments where payments.acct = o.acct and payments.opertype = o.opertype and payments.mode = 1) AS PQtty,  convert(nvarchar(10),o.date,20) as PDate, o.opertype, o.partnerid, o.acct FROM operations o join Payments p on o.Acct = p.Acct AND o.OperType = p.OperType WHERE p.Mode = 1  And p.date>='" + this.StartDate.ToString("yyyy-MM-dd") + "' and p.date<='" + this.EndDate.ToString("yyyy-MM-dd") + "' and (right('00' + cast(o.operType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) not in (select (right('00' + cast(OperType as nvarchar), 2) + right('0000000000' + cast(acct as nvarchar),10)) from Documents) group by (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)), convert(nvarchar(10),o.date,20), p.Date, o.opertype, o.partnerid, o.acct order by invoiceNumber";
                }
                else
                {
                    q2 = "SELECT distinct ROW_NUMBER() OVER (ORDER BY invoiceNumber) rownumber, cast(d.invoicenumber as nvarchar) as invoicenumber, convert(nvarchar(10), d.InvoiceDate,20) as invoicedate, min(PaymentType) AS PType, isnull((case d.opertype when 27 then -1 * ISNULL((p.Qtty),0)  when 38 then -1 * ISNULL((p.Qtty),0) else ISNULL((p.Qtty),0) end),0) AS PQtty, convert(nvarchar(10),invoicedate,20) as PDate, d.opertype, isnull((select top 1 partnerid from operations where acct = d.acct and opertype = d.opertype),0) as partnerid, d.acct FROM Documents d join Payments p on d.Acct = p.Acct AND d.OperType = p.OperType WHERE invoicedate>='" + this.StartDate.ToString("yyyy-MM-dd") + "' and invoicedate<='" + this.EndDate.ToString("yyyy-MM-dd") + "' AND p.mode = 1 group by d.InvoiceNumber, d.Invoicedate, d.acct, d.opertype, d.acct, p.qtty ";
                    q3str = " UNION SELECT distinct ROW_NUMBER() OVER (ORDER BY (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10))) rownumber, (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) as invoicenumber, convert(nvarchar(10),o.date,20) as invoicedate, ISNULL(min(p.Type),0) AS PType, (select isnull((case payments.opertype when 27 then -1 * ISNULL((payments.Qtty),0)  when 38 then -1 * ISNULL((payments.Qtty),0) else ISNULL((payments.Qtty),0) end),0) from payments where payments.acct = o.acct and payments.opertype = o.opertype and payments.mode = 1) AS PQtty, convert(nvarchar(10),p.Date,20) as PDate, o.opertype, o.partnerid, o.acct FROM operations o join Payments p on o.Acct = p.Acct AND o.OperType = p.OperType WHERE p.Mode = 1  And p.date>='" + this.StartDate.ToString("yyyy-MM-dd") + "' and p.date<='" + this.EndDate.ToString("yyyy-MM-dd") + "' and (right('00' + cast(o.operType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)) not in (select (right('00' + cast(OperType as nvarchar), 2) + right('0000000000' + cast(acct as nvarchar),10)) from Documents) group by (right('00' + cast(o.OperType as nvarchar), 2) + right('0000000000' + cast(o.acct as nvarchar),10)), convert(nvarchar(10),o.date,20), p.Date, o.opertype, o.partnerid, o.acct, p.qtty order by invoiceNumber";
                }
            }
            else
            {
                // Standard payment rows join documents to their payments of mode xPType with
                // paymenttype 1. PQtty is the payment's own qtty, negated for opertypes 27 and 38,
                // and PDate is its date, so a document paid in several parts gives several rows.
                q2 = "SELECT distinct ROW_NUMBER() OVER (ORDER BY invoiceNumber) rownumber, cast(d.invoicenumber as nvarchar) as invoicenumber, convert(nvarchar(10), d.InvoiceDate,20) as invoicedate, min(PaymentType) AS PType, isnull((case d.opertype when 27 then -1 * ISNULL((p.Qtty),0)  when 38 then -1 * ISNULL((p.Qtty),0) else ISNULL((p.Qtty),0) end),0) AS PQtty, convert(nvarchar(10),p.date,20) as PDate, d.opertype, isnull((select top 1 partnerid from operations where acct = d.acct and opertype = d.opertype),0) as partnerid, d.acct FROM Documents d join Payments p on d.Acct = p.Acct AND d.OperType = p.OperType WHERE invoicedate>='" + this.StartDate.ToString("yyyy-MM-dd") + "' and invoicedate<='" + this.EndDate.ToString("yyyy-MM-dd") + "' AND p.mode = " + xPType + " and paymenttype = 1 group by d.InvoiceNumber, d.Invoicedate, d.acct, d.opertype, d.acct, p.qtty, p.date ";
            }

            // BUExt already implies the 2021 export. The union brings its own ORDER BY; otherwise
            // rows are ordered by invoice number here.
            if (BUExt && ExportType == exportType.ex2021)
            {
                q2 += q3str;
            }
            else
            {
                q2 += " order by invoiceNumber";
            }

            // dtable1 holds the payment rows, each with rownumber, invoice number and date, PType,
            // PQtty, PDate, opertype, partner id and acct.
            DataTable dtable1 = GlobalData.ExecuteDataset(q2).Tables[0];

            List<string> companies = new List<string>();

            // Collects the company names of the exported invoice rows. The Companies sections list
            // only partners found here.
            if (this.BoolOption9)
            {
                foreach (System.Data.DataRow r in dtable.Rows)
                {
                    companies.Add(r["Company"].ToString());
                }
            }

            if (dtable.Rows.Count > 0)
            {
                string account = "";
                bool hasvat = false;
                short sign = 1;

                // Each pass handles one invoice group. Row i selects, through filter1, all rows
                // with the same invoice number, date, partner (or company) and m163 value, and
                // once the group is done i jumps past them.
                for (int i = 0; i < dtable.Rows.Count; i++) //цикъл през всички записи в заявката
                {
                    double totalsum = 0;
                    bool isbuy = false;
                    short opertype = System.Convert.ToInt16(dtable.Rows[i]["opertype"]);
                    long acct = System.Convert.ToInt64(dtable.Rows[i]["acct"]);
                    string invoicenum = System.Convert.ToString(dtable.Rows[i]["invoicenumber"]);
                    string invoicedate = System.Convert.ToString(dtable.Rows[i]["invoicedate"]);
                    string partnerID = System.Convert.ToString(dtable.Rows[i]["partnerid"]);
                    // From here on, m163 holds the group's code rather than the column expression.
                    m163 = System.Convert.ToString(dtable.Rows[i]["m163"]);
                    short operationsign = System.Convert.ToInt16(dtable.Rows[i]["sign"]);

                    hasvat = false;

                    string vatterm;
                    string direction;
                    accounting acc = new accounting();
                    string directionpay;

                    acc.opertype = opertype;

                    acc.AccountingDate = invoicedate;
                    acc.ViesMonth = invoicedate;
                    acc.Number = invoicenum;

                    // Opertypes 1, 37 and 38 are purchases and become doctype 1 for the purchases
                    // file. Every other opertype is a sale and becomes doctype 2.
                    switch (opertype)
                    {
                        case 1:
                        case 37:
                        case 38:
                            isbuy = true;
                            acc.doctype = 1;
                            break;
                        default:
                            acc.doctype = 2;
                            break;
                    }

                    string vies = "";

                    // Purchases debit the goods lines and credit the partner; sales do the
                    // reverse. Term starts as the operation note for purchases and the document
                    // reason for sales, and vies is the default VAT term for the partner line.
                    if (isbuy)
                    {
                        acc.Term = System.Convert.ToString(dtable.Rows[i]["note"]);
                        direction = "Debit";
                        directionpay = "Credit";
                        acc.DueDate = invoicedate;

                        vies = "2";
                    }
                    else
                    {
                        acc.Term = System.Convert.ToString(dtable.Rows[i]["reason"]);
                        direction = "Credit";
                        directionpay = "Debit";

                        vies = "7";
                    }

                    // A listed Term text sets the Vies code and keeps hasvat false, so goods lines
                    // carry gross amounts and no VAT line is added. Any other text sets Vies "1",
                    // replaces Term with a default (StringOption4 for sales with BoolOption2), and
                    // sets hasvat. For example, with net 20 and VAT 4 under term 7, that gives one
                    // goods line of 24 in the first case, or 20 plus a VAT line of 4 otherwise.
                    switch (acc.Term)
                    {
                        case "чл. 7 ал. 1 от ЗДДС":
                            acc.Vies = "2";
                            break;
                        case "чл. 32 ал. 1 от ЗДДС":
                            acc.Vies = "1";
                            break;
                        case "чл. 28 ал. 1 от ЗДДС":
                            acc.Vies = "1";
                            break;
                        case "чл. 21 ал. 2 от ЗДДС - услуги в ЕС":
                            acc.Vies = "4";
                            break;
                        case "чл. 69 ал. 2 - доставки извън територията на страната":
                            acc.Vies = "1";
                            break;
                        case "чл. 163а ал. 1 - доставки по приложение 2 към глава 19":
                            acc.Vies = "1";
                            break;
                        case "митническа":
                            acc.Vies = "1";
                            break;
                        case "воп":
                            acc.Vies = "1";
                            break;
                        default:
                            acc.Vies = "1";

                            switch (opertype)
                            {
                                case 1:
                                case 37:
                                case 38:
                                    acc.Term = "Доставка на стоки";
                                    break;
                                default:
                                    if (this.BoolOption2)
                                    {
                                        acc.Term = this.StringOption4;
                                    }
                                    else
                                    {
                                        acc.Term = "Продажба";
                                    }
                                    break;
                            }
                            hasvat = true;
                            break;
                    }

                    if (this.BoolOption2)
                    {
                        acc.Reference = this.StringOption6;
                    }

                    sign = 1;

                    // Document type by opertype: 1, 2 and 16 give "1", 26 and 37 give "2", and 27
                    // and 38 give "3". Opertypes 27 and 38 also set sign to -1, so every amount of
                    // the group is negative while the direction stays the same; a 50.00 line
                    // becomes -50.00.
                    switch (opertype)
                    {
                        case 2:
                            acc.Document.DocumentType = "1";
                            break;
                        case 16:
                            acc.Document.DocumentType = "1";
                            break;
                        case 26:
                            acc.Document.DocumentType = "2";
                            break;
                        case 27:
                            acc.Document.DocumentType = "3";
                            sign = -1;
                            break;
                        case 37:
                            acc.Document.DocumentType = "2";
                            break;
                        case 38:
                            acc.Document.DocumentType = "3";
                            sign = -1;
                            break;
                        case 1:
                            acc.Document.DocumentType = "1";
                            break;
                    }

                    // A number built from opertype and acct marks a union row without a document,
                    // and its document type becomes "6".
                    if ((opertype.ToString("00") + acct.ToString("0000000000")).Equals(invoicenum))
                    {
                        acc.Document.DocumentType = "6";
                    }

                    string documenttype = acc.Document.DocumentType;

                    // The document carries the invoice number and date. The Company fields come
                    // from row i, since all rows of a group share the partner or company name.
                    acc.Document.Number = invoicenum;
                    acc.Document.Date = invoicedate;

                    acc.Company.Name = System.Convert.ToString(dtable.Rows[i]["company"]);
                    acc.Company.ContactName = System.Convert.ToString(dtable.Rows[i]["mol"]);
                    acc.Company.Bulstat = System.Convert.ToString(dtable.Rows[i]["bulstat"]);
                    acc.Company.VatNumber = System.Convert.ToString(dtable.Rows[i]["taxno"]);

                    accounting.accountingdetail AccDetail;
                    // filter1 selects the group's rows from dtable. With BUStd in the standard
                    // export, it matches on company name instead of partner id, so partners
                    // sharing a name merge into one entry.
                    string filter1 ="invoicenumber='" + invoicenum + "' and invoicedate='" + invoicedate + "' and partnerid="+ partnerID +" and m163 ='" + m163 + "'";

                    switch (ExportType)
                    {
                        case exportType.standard:
                            filter1 = "invoicenumber='" + invoicenum + "' and invoicedate='" + invoicedate+ "' and partnerid="+ partnerID +" and m163 ='" + m163 + "'";
                            if (BUStd) 
                             filter1 ="invoicenumber='" + invoicenum + "' and invoicedate='" + invoicedate + "' and company='" + acc.Company.Name+ "' and m163 ='" + m163 + "'";
                            break;
                        case exportType.ex2021:
                            filter1 = "invoicenumber='" + invoicenum + "' and invoicedate='" + invoicedate + "' and partnerid="+ partnerID +" and m163 ='" + m163 + "'";
                            break;
                    }

                    // An empty company name skips only row i, without jumping past the group. The
                    // following rows of the same group are therefore checked and logged one by
                    // one.
                    if (string.IsNullOrEmpty(acc.Company.Name))
                    {
                        Logger.RegisterMessage(this, opertype.ToString("00") + " " + acct.ToString("0000000000") + " company name is empty!");
                        continue;
                    }
                    else
                    {
                        System.Data.DataRow[] dtRT = dtable.Select(filter1);

                        // When nothing matches, the group is logged and not exported, and i
                        // advances by one as usual.
                        if (dtRT.Length == 0)
                        {
                            Logger.RegisterMessage(this, opertype.ToString("00") + " " + acct.ToString("0000000000") + " wrong filter expression!\r\n" + filter1);
                        }
                        else
                        {

                            // vatinSum collects the VAT of rows whose term is 11, and vatoutSum
                            // that of rows whose term is 7. After the loop they become the VAT
                            // lines.
                            double vatinSum = 0;
                            double vatoutSum = 0;

                            vatterm = "";

                            double Paymentsum;

                            double sum;
                            double qtty;

                            foreach (System.Data.DataRow row in dtRT)
                            {
                                vatterm = System.Convert.ToString(row["vatterm"]);

                                switch (this.ExportType)
                                {
                                    case exportType.standard:
                                        // Standard export: the goods account comes from the row's
                                        // GoodAccount2 for purchases or GoodAccount for sales,
                                        // with empty parts filled through AddSubAccounts.
                                        account = (isbuy ? AddSubAccounts(System.Convert.ToString(row["goodaccount2"])) : AddSubAccounts(System.Convert.ToString(row["goodaccount"])));

                                        // For m163 codes, the VAT term is forced to 2 on purchases
                                        // and 12 on sales before the VAT sums below, so such rows
                                        // add nothing to vatinSum or vatoutSum.
                                        if (m163.Equals("1") || m163.Equals("2") || m163.Equals("7") || m163.Equals("8"))
                                        {
                                            vatterm = (isbuy ? "2" : "12");
                                        }
                                        break;
                                    case exportType.ex2021:

                                        // 2021 export: goods types 3, 2 and 9 each have their own
                                        // pair of settings, and every other type uses the goods
                                        // pair. Within each pair, sales take the higher-numbered
                                        // setting and purchases the lower.
                                        switch (System.Convert.ToString(row["type"]))
                                        {
                                            case "3":
                                                account = (!isbuy ? this.StringOption15 : this.StringOption14);
                                                break;
                                            case "2":
                                                account = (!isbuy ? this.StringOption17 : this.StringOption16);
                                                break;
                                            case "9":
                                                account = (!isbuy ? this.StringOption11 : this.StringOption10);
                                                break;
                                            default:
                                                account = (!isbuy ? this.StringOption13 : this.StringOption12);
                                                break;
                                        }

                                        if (m163.Equals("1") || m163.Equals("2") || m163.Equals("7") || m163.Equals("8"))
                                        {
                                            vatterm = (isbuy ? "2" : "12");
                                        }

                                        break;
                                }


                                #region измисляне

                                // sum is the net or gross amount, as chosen by hasvat. VAT is
                                // summed by term, from vatin for purchases and from vatout for
                                // sales.
                                if (isbuy)
                                {
                                    sum = (hasvat ? System.Convert.ToDouble(row["sumin"]) : System.Convert.ToDouble(row["suminwithvat"]));

                                    switch (vatterm)
                                    {
                                        case "11":
                                            vatinSum += System.Convert.ToDouble(row["vatin"]);
                                            break;
                                        case "7":
                                            vatoutSum += System.Convert.ToDouble(row["vatin"]);
                                            break;
                                    }


                                }
                                else
                                {
                                    sum = (hasvat ? System.Convert.ToDouble(row["sumout"]) : System.Convert.ToDouble(row["sumoutwithvat"]));

                                    switch (vatterm)
                                    {
                                        case "11":
                                            vatinSum += System.Convert.ToDouble(row["vatout"]);
                                            break;
                                        case "7":
                                            vatoutSum += System.Convert.ToDouble(row["vatout"]);
                                            break;
                                    }
                                }

                                // Purchases then rewrite the term to the codes their lines use: 11
                                // and 7 become 2, and 12 becomes 3. Sales keep the term and copy
                                // it into vies, so the partner line takes the term of the group's
                                // last row.
                                if (isbuy)
                                {
                                    switch (vatterm)
                                    {
                                        case "11":
                                            vatterm = "2";
                                            break;
                                        case "7":
                                            vatterm = "2";
                                            break;
                                        case "12":
                                            vatterm = "3";
                                            break;
                                    }
                                }
                                else
                                {
                                    vies = vatterm;
                                }
                                #endregion

                                // The standard export builds its lines here and then continues
                                // with the next row. The 2021 export falls through to the simpler
                                // merge below.
                                switch (this.ExportType)
                                {
                                    case exportType.standard:
                                        #region Пакети

                                        // accts collects "account:sum:qtty" strings, with sum
                                        // formatted to five decimals, so one packet row can be
                                        // split into several component lines before merging.
                                        List<string> accts = new List<string>();

                                        // With BoolOption8, a goods row whose packets column is
                                        // "pa" is split over the component rows found by the
                                        // query. The account comes from the component goods,
                                        // through the purchase or sales expression.
                                        if (this.BoolOption8 && System.Convert.ToString(row["packets"]).Equals("pa"))//Пакет
                                        {
                                            string goodacctpacket = (isbuy ? goodacct2 : goodname2);

                                            // Finds the component rows linked to this row's goodid
                                            // and acct. Each component's qtty column is multiplied
                                            // by the row's qtty below to give the component
                                            // quantity.
                                            string queryPakets = "select " + goodacctpacket + " as account, o.priceout as price, o.qtty/((select top 1 acct from operations where opertype = 6 and goodid = " + System.Convert.ToString(row["goodid"]) + " and note = " + System.Convert.ToString(row["acct"]) + ")) as qtty from operations o join goods g on o.goodid = g.id where opertype = 5 and acct = (select top 1 acct from operations where opertype = 6 and goodid = " + System.Convert.ToString(row["goodid"]) + " and note = " + System.Convert.ToString(row["acct"]) + ")";

                                            DataTable dtable2 = GlobalData.WHPro.dbApp.ExecuteDataset(queryPakets).Tables[0];

                                            if (dtable2.Rows.Count > 0)
                                            {
                                                // The row amount is split in proportion to each
                                                // component's price times qtty. For example, sum 30
                                                // over components at 2 x 5 = 10 and 4 x 5 = 20 gives
                                                // pr 30, so the parts are 10 and 20.
                                                double sum2 = sum;
                                                double pr = 0;
                                                double qt = 0;
                                                foreach (System.Data.DataRow packetrow in dtable2.Rows)
                                                {
                                                    pr = pr + System.Convert.ToDouble(packetrow["price"]) * System.Convert.ToDouble(packetrow["qtty"]);
                                                    qt = qt + System.Convert.ToDouble(packetrow["qtty"]);
                                                }
                                                foreach (System.Data.DataRow packetrow in dtable2.Rows)
                                                {
                                                    account = System.Convert.ToString(packetrow["account"]);
                                                    sum = sum2 * (System.Convert.ToDouble(packetrow["price"]) * System.Convert.ToDouble(packetrow["qtty"]) / pr);
                                                    accts.Add(account + ":" + sum.ToString(rnString + "000") + ":" + (System.Convert.ToDouble(row["qtty"]) * System.Convert.ToDouble(packetrow["qtty"])));
                                                }
                                            }
                                            else
                                            {
                                                // If the first query finds no components, the latest
                                                // matching record dated up to the invoice date is
                                                // used instead, with the same proportional split.
                                                queryPakets = "select " + goodacctpacket + " as account, o.priceout as price, o.qtty/((select top 1 qtty from operations where opertype = 25 and date <= '" + invoicedate + "' and goodid = " + System.Convert.ToString(row["goodid"]) + " order by id desc)) as qtty from operations o join goods g on o.goodid = g.id where opertype = 24 and acct = (select top 1 acct from operations where opertype = 25 and date <= '" + invoicedate + "' and goodid = " + System.Convert.ToString(row["goodid"]) + " order by id desc)";

                                                dtable2 = GlobalData.WHPro.dbApp.ExecuteDataset(queryPakets).Tables[0];

                                                if (dtable2.Rows.Count > 0)
                                                {
                                                    double sum2 = sum;
                                                    double pr = 0;
                                                    double qt = 0;
                                                    foreach (System.Data.DataRow packetrow in dtable2.Rows)
                                                    {
                                                        pr = pr + System.Convert.ToDouble(packetrow["price"]) * System.Convert.ToDouble(packetrow["qtty"]);
                                                        qt = qt + System.Convert.ToDouble(packetrow["qtty"]);
                                                    }
                                                    foreach (System.Data.DataRow packetrow in dtable2.Rows)
                                                    {
                                                        account = System.Convert.ToString(packetrow["account"]);
                                                        sum = sum2 * (System.Convert.ToDouble(packetrow["price"]) * System.Convert.ToDouble(packetrow["qtty"]) / pr);
                                                        accts.Add(account + ":" + sum.ToString(rnString + "000") + ":" + (System.Convert.ToDouble(row["qtty"]) * System.Convert.ToDouble(packetrow["qtty"])));
                                                    }
                                                }
                                                else
                                                {
                                                    // With no components at all, the whole amount stays
                                                    // on the row's own account.
                                                    accts.Add(account + ":" + sum.ToString(rnString + "000") + ":" + System.Convert.ToDouble(row["qtty"]));
                                                }
                                            }
                                        }
                                        else
                                        {
                                            accts.Add(account + ":" + sum.ToString(rnString + "000") + ":" + System.Convert.ToDouble(row["qtty"]));
                                        }

                                        foreach (string acc_p in accts)
                                        {
                                            // Each entry is split back into its parts. The row's
                                            // own qtty is kept when the third part cannot be
                                            // parsed.
                                            account = acc_p.Split(':')[0];
                                            sum = System.Convert.ToDouble(acc_p.Split(':')[1]);
                                            qtty = System.Convert.ToDouble(row["qtty"]);

                                            try
                                            {
                                                qtty = System.Convert.ToDouble(acc_p.Split(':')[2]);
                                            }
                                            catch
                                            {
                                            }

                                            // Lines with the same account, VAT term and direction
                                            // are merged into one. The matched line is removed and
                                            // added again, so it moves to the end of the list.
                                            accounting.accountingdetail AccDetail2 = acc.AccountingDetails.Find(item => item.AccountNumber.Equals(account) && item.VatTerm.Equals(vatterm) && item.Direction.Equals(direction));

                                            if (AccDetail2 != null)
                                            {
                                                acc.AccountingDetails.Remove(AccDetail2);
                                                // amount keeps the unrounded total and Amount its
                                                // two-decimal text. With BoolOption0, the quantity
                                                // is added as well and price becomes amount over
                                                // quantity. For example, sums 10.00 for 2 units and
                                                // 15.00 for 3 units give quantity "5.000" and price
                                                // "5.00".
                                                AccDetail2.amount = AccDetail2.amount + sign * sum;
                                                AccDetail2.Amount = AccDetail2.amount.ToString(rnString);
                                                totalsum += sign * sum;
                                                if (this.BoolOption0)
                                                {
                                                    AccDetail2.AccountMaterialDetail.Quantity = (System.Convert.ToDouble(AccDetail2.AccountMaterialDetail.Quantity) + sign * qtty).ToString(rnString + "0");
                                                    AccDetail2.AccountMaterialDetail.Price = (AccDetail2.amount / System.Convert.ToDouble(AccDetail2.AccountMaterialDetail.Quantity)).ToString(rnString);
                                                }
                                            }
                                            else
                                            {
                                                AccDetail2 = new accounting.accountingdetail();
                                                AccDetail2.Direction = direction;
                                                AccDetail2.AccountNumber = account;
                                                AccDetail2.VatTerm = vatterm;
                                                AccDetail2.amount = sign * sum;
                                                AccDetail2.Amount = AccDetail2.amount.ToString(rnString);
                                                totalsum += sign * sum;

                                                // A new line gets a material detail with
                                                // BoolOption0: price is sum over qtty rounded to 10
                                                // decimals and shown with two. With BoolOption4,
                                                // only goods whose type is neither 2 nor 3 get one.
                                                if (this.BoolOption0)
                                                {
                                                    if (this.BoolOption4)
                                                    {
                                                        if (!row["type"].ToString().Equals("2") && !row["type"].ToString().Equals("3"))
                                                        {
                                                            AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum / qtty, RoundNumber * 5).ToString(rnString);
                                                            AccDetail2.AccountMaterialDetail.Quantity = (sign * qtty).ToString(rnString + "0");
                                                        }
                                                    }
                                                    else
                                                    {
                                                        AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum / qtty, RoundNumber * 5).ToString(rnString);
                                                        AccDetail2.AccountMaterialDetail.Quantity = (sign * qtty).ToString(rnString + "0");
                                                    }
                                                }
                                            }

                                            acc.AccountingDetails.Add(AccDetail2);
                                        }

                                        // This continue applies to the foreach over the group
                                        // rows, so the 2021 merge below is skipped.
                                        continue;

                                    #endregion
                                    case exportType.ex2021:
                                        break;

                                    default:
                                        continue;
                                }

                                // 2021 merge: uses the same key as above and updates amount and
                                // Amount, without material details.
                                AccDetail = acc.AccountingDetails.Find(item => item.AccountNumber.Equals(account) && item.VatTerm.Equals(vatterm) && item.Direction.Equals(direction));

                                if (AccDetail != null)
                                {
                                    acc.AccountingDetails.Remove(AccDetail);
                                    AccDetail.Amount = (AccDetail.amount + sign * sum).ToString(rnString);
                                    AccDetail.amount = AccDetail.amount + sign * sum;
                                    acc.AccountingDetails.Add(AccDetail);
                                    totalsum += sign * sum;
                                }
                                else
                                {
                                    AccDetail = new accounting.accountingdetail();
                                    AccDetail.Direction = direction;
                                    AccDetail.AccountNumber = account;
                                    AccDetail.VatTerm = vatterm;
                                    AccDetail.Amount = (sign * sum).ToString(rnString);
                                    AccDetail.amount = sign * sum;
                                    acc.AccountingDetails.Add(AccDetail);
                                    totalsum += sign * sum;
                                }
                            }

                            // After all rows, VAT lines go on the VAT purchases or VAT sales
                            // account, but only when hasvat is set and the sum is positive. Their
                            // term is 2 for purchases, and 11 or 7 for sales.
                            account = (isbuy ? this.StringOption8 : this.StringOption9);

                            if (hasvat && vatinSum > 0)
                            {
                                AccDetail = new accounting.accountingdetail();
                                AccDetail.Direction = direction;
                                AccDetail.AccountNumber = account;
                                AccDetail.VatTerm = (isbuy ? "2" : "11");
                                AccDetail.Amount = (sign * vatinSum).ToString(rnString);
                                AccDetail.amount = sign * vatinSum;
                                acc.AccountingDetails.Add(AccDetail);
                                totalsum += sign * vatinSum;
                            }

                            if (hasvat && vatoutSum > 0)
                            {
                                AccDetail = new accounting.accountingdetail();
                                AccDetail.Direction = direction;
                                AccDetail.AccountNumber = account;
                                AccDetail.VatTerm = (isbuy ? "2" : "7");
                                AccDetail.Amount = (sign * vatoutSum).ToString(rnString);
                                AccDetail.amount = sign * vatoutSum;
                                acc.AccountingDetails.Add(AccDetail);
                                totalsum += sign * vatoutSum;
                            }

                            double vatsum = vatinSum + vatoutSum;

                            // Paymentsum adds up the Amount texts, each already rounded to two
                            // decimals, before the partner line exists.
                            Paymentsum = acc.AccountingDetails.Sum(item => Convert.ToDouble(item.Amount));

                            switch (this.ExportType)
                            {
                                case exportType.standard:
                                    // Partner account: StringOption0 or StringOption1 through
                                    // AddSubAccounts in the standard export, or StringOption18 or
                                    // StringOption19 in the 2021 export. In the standard export,
                                    // BoolOption3 appends the payment-type account from
                                    // PaymentString.
                                    account = (isbuy ? AddSubAccounts(this.StringOption0) : AddSubAccounts(this.StringOption1));
                                    break;
                                case exportType.ex2021:
                                    account = (isbuy ? this.StringOption18 : this.StringOption19);
                                    break;
                            }

                            if (this.BoolOption3)
                            {
                                switch (this.ExportType)
                                {
                                    case exportType.standard:
                                        account = account + "/" + PaymentString(System.Convert.ToInt32(dtable.Rows[i]["PaymentType"]));
                                        break;
                                }
                            }

                            // The partner line takes the opposite direction, the vies term, and
                            // the unrounded totalsum formatted to two decimals.
                            AccDetail = new accounting.accountingdetail();
                            AccDetail.Direction = directionpay;
                            AccDetail.AccountNumber = account;
                            AccDetail.VatTerm = vies;
                            AccDetail.Amount = totalsum.ToString(rnString);

                            acc.AccountingDetails.Add(AccDetail);
                            // Rounding correction: if the sum of the rounded lines differs from
                            // the rounded total, the difference is taken from the line third from
                            // the end. For example, two goods lines of 10.004 on different
                            // accounts give 10.00 each, Paymentsum 20.00 and partner 20.01, so num
                            // is -0.01. The first goods line becomes 10.01 and both sides are
                            // 20.01.
                            double num = Paymentsum - Convert.ToDouble(AccDetail.Amount);
                            if (num != 0)
                            {
                                acc.AccountingDetails[acc.AccountingDetails.Count - 3].Amount = (Convert.ToDouble(acc.AccountingDetails[acc.AccountingDetails.Count - 3].Amount) - num).ToString(rnString);
                            }

                            // An m163 code of 1 or 2 yields ICA type 4, and 7 or 8 yields type 9.
                            // The code itself becomes ICAType163a, the document type is 1, and
                            // VATAmount comes from the group's VAT sums.
                            if (!string.IsNullOrEmpty(m163))
                            {
                                string t163a = "";
                                string c163a = "";
                                string acc163a = "";
                                string doctype163a = "";

                                switch (m163)
                                {
                                    case "1":
                                        t163a = "4";
                                        c163a = "Обратно начисляване по чл. 163а от ЗДДС";
                                        acc163a = "1";
                                        doctype163a = "1";
                                        break;
                                    case "2":
                                        t163a = "4";
                                        c163a = "Обратно начисляване по чл. 163а от ЗДДС";
                                        acc163a = "2";
                                        doctype163a = "1";
                                        break;
                                    case "7":
                                        t163a = "9";
                                        c163a = "Самоначисляване на ДДС при услуга";
                                        acc163a = "7";
                                        doctype163a = "1";
                                        break;
                                    case "8":
                                        t163a = "9";
                                        c163a = "Самоначисляване на ДДС при услуга";
                                        acc163a = "8";
                                        doctype163a = "1";
                                        break;
                                }

                                if (!string.IsNullOrEmpty(t163a))
                                {
                                    acc.ICA.ICAType = t163a;
                                    acc.ICA.ViesMonth = invoicedate;
                                    acc.ICA.Reference = "";
                                    acc.ICA.Term = c163a;
                                    acc.ICA.VATAmount = (vatsum).ToString(rnString);
                                    acc.ICA.ICAType163a = acc163a;
                                    acc.ICA.Document.Number = invoicenum;
                                    acc.ICA.Document.Date = invoicedate;
                                    acc.ICA.Document.DocumentType = doctype163a;
                                }
                            }

                            // The document entry is stored before the cost entries built from the
                            // same rows.
                            resAcc.Add(acc);

                            // With BoolOption1, sales-side groups (opertypes 2, 16, 26 and 27)
                            // also get cost entries of document type 10. In the standard export
                            // with BoolOption02 on, both goods account texts of row i must have at
                            // least two characters.
                            if (this.BoolOption1)
                            {
                                if (ExportType == exportType.ex2021 || !this.BoolOption02 || (System.Convert.ToString(dtable.Rows[i]["goodaccount"]).Length >= 2 && System.Convert.ToString(dtable.Rows[i]["goodaccount2"]).Length >= 2))
                                {
                                    switch (opertype)
                                    {
                                        case 2://Продажба
                                        case 16://Продажба по сметка
                                        case 26://Връщ от клиент
                                        case 27://Връщане дистрибутор
                                            foreach (System.Data.DataRow row in dtRT)
                                            {
                                                #region Запис oporki

                                                string account2 = "";

                                                // Only rows with a non-zero sign and goods type 0
                                                // produce a cost line.
                                                if (System.Convert.ToInt32(row["sign"]) != 0 && System.Convert.ToInt32(row["type"]) == 0)
                                                {
                                                    #region Идентификатори Код и Име на стоките

                                                    switch (ExportType)
                                                    {
                                                        case exportType.standard:
                                                            account = AddSubAccounts(System.Convert.ToString(row["goodaccount"]));
                                                            account2 = AddSubAccounts(System.Convert.ToString(row["goodaccount2"]));
                                                            break;
                                                        case exportType.ex2021:

                                                            switch (System.Convert.ToString(row["type"]))
                                                            {
                                                                case "3":
                                                                    account = this.StringOption15;
                                                                    account2 = this.StringOption14;
                                                                    break;
                                                                case "2":
                                                                    account = this.StringOption17;
                                                                    account2 = this.StringOption16;
                                                                    break;
                                                                case "9":
                                                                    account = this.StringOption11;
                                                                    account2 = this.StringOption10;
                                                                    break;
                                                                default:
                                                                    account = this.StringOption13;
                                                                    account2 = this.StringOption12;
                                                                    break;
                                                            }
                                                            break;
                                                    }

                                                    #endregion

                                                    // acc1 is a new entry of document type 10 for this
                                                    // invoice. In the 2021 export it serves only as the
                                                    // search key when a matching entry already exists.
                                                    accounting acc1 = new accounting();

                                                    acc1.opertype = opertype;

                                                    acc1.AccountingDate = invoicedate;
                                                    acc1.ViesMonth = invoicedate;

                                                    if (this.BoolOption2)
                                                    {
                                                        acc1.Term = this.StringOption4;
                                                        acc1.Reference = this.StringOption6;
                                                    }

                                                    acc1.Vies = "1";

                                                    acc1.Document.DocumentType = "10";
                                                    acc1.Document.Number = invoicenum;
                                                    acc1.Document.Date = invoicedate;

                                                    acc1.Company.Name = System.Convert.ToString(dtable.Rows[i]["company"]);
                                                    acc1.Company.ContactName = System.Convert.ToString(dtable.Rows[i]["mol"]);
                                                    acc1.Company.Bulstat = System.Convert.ToString(dtable.Rows[i]["bulstat"]);
                                                    acc1.Company.VatNumber = System.Convert.ToString(dtable.Rows[i]["taxno"]);

                                                    // sum3 is the row's purchase value, net or gross as
                                                    // hasvat says, with the group's sign. For example,
                                                    // qtty 2 at pricein 7 with hasvat set gives 14.00.
                                                    double sum3 = sign * (hasvat ? System.Convert.ToDouble(row["sumin"]) : System.Convert.ToDouble(row["suminwithvat"]));
                                                    accounting acc2 = null;

                                                    switch (ExportType)
                                                    {
                                                        case exportType.standard:
                                                            acc2 = null;
                                                            break;
                                                        case exportType.ex2021:
                                                            // The 2021 export merges all cost lines of one
                                                            // invoice into one entry, found by opertype, number,
                                                            // date, bulstat and document type 10. The standard
                                                            // export makes one entry per row.
                                                            acc2 = resAcc.Find(item => item.opertype == acc1.opertype && item.Document.Number == acc1.Document.Number && item.Document.Date == acc1.Document.Date && item.Company.Bulstat == acc1.Company.Bulstat && item.Document.DocumentType == acc1.Document.DocumentType);
                                                            break;
                                                    }

                                                    accounting.accountingdetail AccDetail2;

                                                    if (acc2 != null)
                                                    {
                                                        // Removing and re-adding moves the merged entry to
                                                        // the end of resAcc, which is also its position in
                                                        // the file.
                                                        resAcc.Remove(acc2);

                                                        // Lines are matched by account and direction only.
                                                        // The debit line uses directionpay with the
                                                        // sales-side goods account, and the credit line uses
                                                        // direction with account2.
                                                        AccDetail2 = acc2.AccountingDetails.Find(item => item.AccountNumber == account && item.Direction == directionpay);

                                                        if (AccDetail2 != null)
                                                        {
                                                            acc2.AccountingDetails.Remove(AccDetail2);
                                                            AccDetail2.Amount = (System.Convert.ToDouble(AccDetail2.Amount) + sum3).ToString(rnString);
                                                            acc2.AccountingDetails.Add(AccDetail2);
                                                        }
                                                        else
                                                        {
                                                            AccDetail2 = new accounting.accountingdetail();
                                                            AccDetail2.Amount = sum3.ToString(rnString);
                                                            AccDetail2.AccountNumber = account;
                                                            AccDetail2.VatTerm = "1";
                                                            AccDetail2.Direction = directionpay;

                                                            if (this.BoolOption0)
                                                            {
                                                                if (BoolOption4)
                                                                {
                                                                    if (row["type"].Equals("3"))
                                                                    {
                                                                        AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                        AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                    AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                }
                                                            }

                                                            acc2.AccountingDetails.Add(AccDetail2);
                                                        }

                                                        // The credit line on account2 is matched and
                                                        // increased the same way.
                                                        AccDetail2 = acc2.AccountingDetails.Find(item => item.AccountNumber == account2 && item.Direction == direction);
                                                        if (AccDetail2 != null)
                                                        {
                                                            acc2.AccountingDetails.Remove(AccDetail2);
                                                            AccDetail2.Amount = (System.Convert.ToDouble(AccDetail2.Amount) + sum3).ToString(rnString);
                                                            acc2.AccountingDetails.Add(AccDetail2);
                                                        }
                                                        else
                                                        {
                                                            AccDetail2 = new accounting.accountingdetail();
                                                            AccDetail2.Amount = sum3.ToString(rnString);
                                                            AccDetail2.AccountNumber = account2;
                                                            AccDetail2.VatTerm = "1";
                                                            AccDetail2.Direction = direction;

                                                            if (this.BoolOption0)
                                                            {
                                                                if (BoolOption4)
                                                                {
                                                                    if (row["type"].Equals("3"))
                                                                    {
                                                                        AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                        AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                    }
                                                                }
                                                                else
                                                                {
                                                                    AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                    AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                }
                                                            }

                                                            acc2.AccountingDetails.Add(AccDetail2);
                                                        }

                                                        resAcc.Add(acc2);
                                                    }
                                                    else
                                                    {
                                                        // The first cost line for this key is a debit on
                                                        // account and a credit on account2 of the same
                                                        // amount, both with term 1.
                                                        AccDetail2 = new accounting.accountingdetail();
                                                        AccDetail2.Amount = sum3.ToString(rnString);
                                                        AccDetail2.AccountNumber = account;
                                                        AccDetail2.VatTerm = "1";
                                                        AccDetail2.Direction = directionpay;

                                                        if (this.BoolOption0)
                                                        {
                                                            if (BoolOption4)
                                                            {
                                                                if (row["type"].Equals("3"))
                                                                {
                                                                    AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                    AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                }
                                                            }
                                                            else
                                                            {
                                                                AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                            }
                                                        }

                                                        acc1.AccountingDetails.Add(AccDetail2);

                                                        AccDetail2 = new accounting.accountingdetail();
                                                        AccDetail2.Amount = sum3.ToString(rnString);
                                                        AccDetail2.AccountNumber = account2;
                                                        AccDetail2.VatTerm = "1";
                                                        AccDetail2.Direction = direction;

                                                        if (this.BoolOption0)
                                                        {
                                                            if (BoolOption4)
                                                            {
                                                                if (row["type"].Equals("3"))
                                                                {
                                                                    AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                    AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                                }
                                                            }
                                                            else
                                                            {
                                                                AccDetail2.AccountMaterialDetail.Price = System.Math.Round(sum3 / System.Convert.ToDouble(row["qtty"]), RoundNumber * 5).ToString(rnString);
                                                                AccDetail2.AccountMaterialDetail.Quantity = (sign * System.Convert.ToDouble(row["qtty"])).ToString(rnString + "0");
                                                            }
                                                        }

                                                        acc1.AccountingDetails.Add(AccDetail2);

                                                        // doctype 2 sends cost entries to the sales file.
                                                        acc1.doctype = 2;

                                                        resAcc.Add(acc1);
                                                    }

                                                }


                                                #endregion
                                            }
                                            break;
                                        default:
                                            break;
                                    }
                                }
                            }
                            // Skips the rest of the group. With rows 4, 5 and 6 matched at i = 4,
                            // i becomes 6 and the loop's increment moves on to 7. This relies on
                            // the sort order placing the group's rows right after row i.
                            i = i + dtRT.Length - 1;
                        }

                    }
                }
            }

            // Second pass: each payment row becomes an entry with a payment account line and a
            // partner line of the same amount. payment_doc keeps the keys already booked, so a row
            // whose key is already recorded is skipped.
            foreach (System.Data.DataRow r in dtable1.Rows)
            {
                string account = "";
                double Paymentsum;
                string direction;
                string directionpay;
                bool isbuy = false;

                // The invoice number, invoice date and row number form the key stored in
                // payment_doc.
                string number = r["invoicenumber"].ToString();
                string date = r["invoicedate"].ToString();
                string rowindex = r["rownumber"].ToString();

                if (!payment_doc.Contains(number + ":" + date + ":" + rowindex))
                {
                    string date2 = "";
                    date2 = r["pdate"].ToString();

                    // Rows with the same invoice number, payment date and row number are booked
                    // together; the row number keeps separate payments apart.
                    System.Data.DataRow[] rows = dtable1.Select("invoicenumber = '" + number + "' and pdate ='" + date2 + "' and rownumber=" + rowindex);

                    for (int i = 0; i < rows.Length; i++)
                    {
                        // PType selects the payment account in the 2021 export. PQtty is the
                        // amount of both lines.
                        int pType = System.Convert.ToInt32(rows[i]["PType"]);
                        string datapayment = date;
                        pType = System.Convert.ToInt32(rows[i]["PType"]);
                        Paymentsum = System.Convert.ToDouble(rows[i]["PQtty"]);

                        datapayment = System.Convert.ToString(rows[i]["PDate"]);

                        accounting acc = new accounting();

                        acc.opertype = System.Convert.ToInt32(rows[i]["opertype"]);
                        long acct = System.Convert.ToInt32(rows[i]["acct"]);

                        // doctype 3 marks sales-side payments and 4 marks purchase payments.
                        acc.doctype = 3;
                        switch (acc.opertype)
                        {
                            case 1:
                            case 37:
                            case 38:
                                isbuy = true;
                                break;
                        }

                        if (isbuy)
                        {
                            direction = "Debit";
                            directionpay = "Credit";

                            // DueDate is set only on purchase payments.
                            acc.DueDate = date;
                        }
                        else
                        {
                            direction = "Credit";
                            directionpay = "Debit";
                        }
                        
                        if (isbuy)
                        {
                            acc.doctype = 4;
                        }
                        // Term and Reference come from StringOption5 and StringOption7 with
                        // BoolOption2; otherwise they are a fixed term and an empty reference.
                        if (this.BoolOption2)
                        {
                            acc.Term = this.StringOption5;
                            acc.Reference = this.StringOption7;
                        }
                        else
                        {
                            acc.Term = "Разплащане по документ";
                            acc.Reference = "";
                        }
                        // The entry and its Document are dated with the payment date.
                        acc.AccountingDate = datapayment;
                        acc.ViesMonth = datapayment;
                        acc.Vies = "1";

                        // With BoolOption4 in the 2021 export, the document type follows the
                        // opertype as in the invoice entries. Otherwise payments use 9 for
                        // purchases and 8 for sales. Made-up numbers still switch to 6.
                        if (BoolOption4 && ExportType == exportType.ex2021)
                        {
                            switch (acc.opertype)
                            {
                                case 1:
                                case 2:
                                case 16:
                                    acc.Document.DocumentType = "1";
                                    break;
                                case 26:
                                case 37:
                                    acc.Document.DocumentType = "2";
                                    break;
                                case 27:
                                case 38:
                                    acc.Document.DocumentType = "3";
                                    break;
                            }
                        }
                        else
                        {
                            acc.Document.DocumentType = (isbuy ? "9" : "8");
                        }

                        if ((acc.opertype.ToString("00") + acct.ToString("0000000000")).Equals(number))
                        {
                            acc.Document.DocumentType = "6";
                        }

                        string documenttype = acc.Document.DocumentType;

                        acc.Document.Number = number;
                        acc.Document.Date = datapayment;

                        ((Telbebex.Nomenclatures.Nomenclature)GlobalData.WHPro.partners).Find((long)Convert.ToInt32(rows[i]["partnerid"]));
                        // The partner is looked up by id with Find first, and the company fields
                        // are then read from partners.Partner; the code relies on that order.
                        acc.Company.Name = GlobalData.WHPro.partners.Partner.DisplayCompany;
                        acc.Company.ContactName = GlobalData.WHPro.partners.Partner.DisplayMOL;
                        acc.Company.Bulstat = GlobalData.WHPro.partners.Partner.Bulstat;
                        acc.Company.VatNumber = GlobalData.WHPro.partners.Partner.TaxNo;

                        // Payment account: StringOption3 in the standard export, or in the 2021
                        // export the setting that PaymentString maps to the payment type.
                        switch (this.ExportType)
                        {
                            case exportType.standard:
                                account = AddSubAccounts(this.StringOption3);
                                break;
                            case exportType.ex2021:
                                account =PaymentString(pType);
                                break;
                        }
                        // A blank account skips the row without recording it in payment_doc.
                        if (!string.IsNullOrEmpty(account) && !string.IsNullOrWhiteSpace(account))
                        {
                            // First line: the payment account, in the direction opposite to the
                            // invoice's goods lines, with term 1.
                            accounting.accountingdetail AccDetail = new accounting.accountingdetail();
                            AccDetail.Direction = directionpay;
                            AccDetail.AccountNumber = account;
                            AccDetail.Amount = Paymentsum.ToString(rnString);
                            AccDetail.VatTerm = "1";
                            acc.AccountingDetails.Add(AccDetail);

                            switch (this.ExportType)
                            {
                                case exportType.standard:
                                    // Partner account on the other side. Purchases use
                                    // StringOption0 as it is. Sales use StringOption1 plus
                                    // StringOption01 with BoolOption3, or else StringOption1
                                    // through AddSubAccounts. The 2021 export uses StringOption18
                                    // or StringOption19.
                                    account = (isbuy ? this.StringOption0 : (this.BoolOption3 ? (this.StringOption1 + "/" + this.StringOption01) : AddSubAccounts(this.StringOption1)));
                                    break;
                                case exportType.ex2021:
                                    account = (isbuy ? this.StringOption18 : this.StringOption19);
                                    break;
                            }

                            // Second line: the partner account in the goods direction with the
                            // same amount, so the entry balances.
                            AccDetail = new accounting.accountingdetail();
                            AccDetail.Direction = direction;
                            AccDetail.AccountNumber = account;
                            AccDetail.Amount = Paymentsum.ToString(rnString);
                            AccDetail.VatTerm = "1";
                            acc.AccountingDetails.Add(AccDetail);

                            resAcc.Add(acc);

                            payment_doc.Add(number + ":" + date + ":" + rowindex);
                        }
                    }
                }
            }

            #endregion

            #region Files

            // Blank file-name settings fall back to the sales, purchases and payments texts, which
            // are stored back into the settings.
            if (string.IsNullOrEmpty(this.StringOption21.Trim()))
            {
                this.StringOption21 = sales;
            }
            if (string.IsNullOrEmpty(this.StringOption22.Trim()))
            {
                this.StringOption22 = purchases;
            }
            if (string.IsNullOrEmpty(this.StringOption23.Trim()))
            {
                this.StringOption23 = payments;
            }

            // File names end with a time stamp to the minute, so two runs in the same minute
            // produce the same path. XmlTextWriter creates or overwrites the file.
            string unloadsalesfile = System.IO.Path.Combine(this.GlobalExchangeFolder, this.StringOption21 + "_" + System.DateTime.Now.ToString("yyyyMMddHHmm") + ".xml");
            string unloadpurchasesfile = System.IO.Path.Combine(this.GlobalExchangeFolder, this.StringOption22 + "_" + System.DateTime.Now.ToString("yyyyMMddHHmm") + ".xml");
            string unloadpaymentsfile = System.IO.Path.Combine(this.GlobalExchangeFolder, this.StringOption23 + "_" + System.DateTime.Now.ToString("yyyyMMddHHmm") + ".xml");

            XmlTextWriter writersales = null;
            XmlTextWriter writerpurchase = null;
            XmlTextWriter writerpayment = null;

            XmlWriterSettings settingsB = new XmlWriterSettings();
            settingsB.NewLineOnAttributes = true;

            // Each chosen file gets a writer and a TransferData root, and AddElement writes an
            // xmlns attribute on that root. The Accountings element is left open for the routing
            // loop and closed at the end.
            if (OptionList.Contains(sales))
            {
                writersales = new XmlTextWriter(unloadsalesfile, System.Text.Encoding.UTF8);
                writersales.WriteStartDocument(true);
                writersales.Formatting = System.Xml.Formatting.Indented;
                writersales.Indentation = 2;
                writersales.WriteStartElement("TransferData");
                AddElement("xmlns", "urn:Transfer", writersales);

                if (this.BoolOption9)
                {


                    // Reads partners of all documents in the period, one row per distinct set of
                    // company data and operation type. A partner with several opertypes can
                    // therefore be written more than once.
                    string q11 = "select REPLACE(p.company2, '''','') as [Name],p.mol2 as [ContactName],p.bulstat as [Bulstat],p.taxno as [VatNumber],p.address2 as [Location],p.city2 as City,p.phone as [Phone],p.bankname as [BankName],p.bankcode as [BankCode],p.BankAcct as [BankAcct], p.Note1, p.Note2  from Documents d join operations o on (d.opertype=o.opertype and d.acct=o.acct)  left join partners p on o.partnerid=p.id where d.invoicedate>='" + StartDate.ToString("yyyy-MM-dd") + "' and d.invoicedate<='" + EndDate.ToString("yyyy-MM-dd") + "' group by p.company2,p.bulstat,p.taxno,p.mol2,p.city2,p.phone,p.address2,p.bankname,p.bankcode,p.BankAcct,d.OperType, p.Note1, p.Note2";
                    this.dsP = GlobalData.ExecuteDataset(q11);

                    writersales.WriteStartElement("Companies");

                    for (int i = 0; i <= dsP.Tables[0].Rows.Count - 1; i++)
                    {
                        string companies_name = System.Convert.ToString(dsP.Tables[0].Rows[i][0]);

                        // Only partners whose name appears among the exported invoice rows are
                        // written.
                        if (companies.Contains(companies_name))
                        {

                            writersales.WriteStartElement("Company");
                            AddElement("Name", dsP.Tables[0].Rows[i][0].ToString(), writersales);
                            AddElement("ContactName", dsP.Tables[0].Rows[i][1].ToString(), writersales);
                            AddElement("Bulstat", dsP.Tables[0].Rows[i][2].ToString(), writersales);
                            AddElement("VatNumber", dsP.Tables[0].Rows[i][3].ToString(), writersales);

                            writersales.WriteStartElement("Address");
                            AddElement("Location", dsP.Tables[0].Rows[i][4].ToString(), writersales);
                            AddElement("City", dsP.Tables[0].Rows[i][5].ToString(), writersales);
                            AddElement("Phone", dsP.Tables[0].Rows[i][6].ToString(), writersales);
                            writersales.WriteEndElement();

                            writersales.WriteStartElement("BankAccounts");
                            writersales.WriteStartElement("BankAccount");
                            // Bank name and bank code get a trailing space, and the account number
                            // is a single space.
                            AddElement("BankName", dsP.Tables[0].Rows[i][7].ToString() + " ", writersales);
                            AddElement("BankCode", dsP.Tables[0].Rows[i][8].ToString() + " ", writersales);
                            AddElement("AccountNumber", " ", writersales);
                            writersales.WriteEndElement();
                            writersales.WriteEndElement();

                            writersales.WriteStartElement("CompanyAccounts");

                            // With BoolOption01, the partner's Note1 or Note2, as chosen in
                            // OptionList2 and OptionList3, is copied into StringOption0 and
                            // StringOption1. A choice containing neither 1 nor 2 stores a single
                            // space.
                            if (this.BoolOption01)
                            {
                                if (OptionList2.Contains("1"))
                                {
                                    this.StringOption0 = dsP.Tables[0].Rows[i]["Note1"].ToString();
                                }
                                else if (OptionList2.Contains("2"))
                                {
                                    this.StringOption0 = dsP.Tables[0].Rows[i]["Note2"].ToString();
                                }
                                else
                                {
                                    this.StringOption0 = " ";
                                }

                                if (OptionList3.Contains("1"))
                                {
                                    this.StringOption1 = dsP.Tables[0].Rows[i]["Note1"].ToString();
                                }
                                else if (OptionList3.Contains("2"))
                                {
                                    this.StringOption1 = dsP.Tables[0].Rows[i]["Note2"].ToString();
                                }
                                else
                                {
                                    this.StringOption1 = " ";
                                }

                            }

                            // CompanyAccounts lists StringOption18 and StringOption19, each
                            // through AddSubAccounts.
                            writersales.WriteStartElement("CompanyAccount");
                            AddElement("AccountNumber", AddSubAccounts(this.StringOption18), writersales);
                            writersales.WriteEndElement();
                            writersales.WriteStartElement("CompanyAccount");
                            AddElement("AccountNumber", AddSubAccounts(this.StringOption19), writersales);
                            writersales.WriteEndElement();

                            writersales.WriteEndElement();
                            writersales.WriteEndElement();
                        }
                    }

                    writersales.WriteEndElement();

                }

                writersales.WriteStartElement("Accountings");
            }

            // The purchases file is built the same way as the sales file, with its own Companies
            // section.
            if (OptionList.Contains(purchases))
            {
                writerpurchase = new XmlTextWriter(unloadpurchasesfile, System.Text.Encoding.UTF8);
                writerpurchase.WriteStartDocument(true);
                writerpurchase.Formatting = System.Xml.Formatting.Indented;
                writerpurchase.Indentation = 2;
                writerpurchase.WriteStartElement("TransferData");
                AddElement("xmlns", "urn:Transfer", writerpurchase);

                if (this.BoolOption9)
                {
                    string q11 = "select REPLACE(p.company2, '''','') as [Name],p.mol2 as [ContactName],p.bulstat as [Bulstat],p.taxno as [VatNumber],p.address2 as [Location],p.city2 as City,p.phone as [Phone],p.bankname as [BankName],p.bankcode as [BankCode],p.BankAcct as [BankAcct], p.Note1, p.Note2  from Documents d join operations o on (d.opertype=o.opertype and d.acct=o.acct)  left join partners p on o.partnerid=p.id where d.invoicedate>='" + StartDate.ToString("yyyy-MM-dd") + "' and d.invoicedate<='" + EndDate.ToString("yyyy-MM-dd") + "' group by p.company2,p.bulstat,p.taxno,p.mol2,p.city2,p.phone,p.address2,p.bankname,p.bankcode,p.BankAcct,d.OperType, p.Note1, p.Note2";
                    this.dsP = GlobalData.ExecuteDataset(q11);

                    writerpurchase.WriteStartElement("Companies");

                    for (int i = 0; i <= dsP.Tables[0].Rows.Count - 1; i++)
                    {
                        string companies_name = System.Convert.ToString(dsP.Tables[0].Rows[i][0]);

                        if (companies.Contains(companies_name))
                        {

                            writerpurchase.WriteStartElement("Company");
                            AddElement("Name", dsP.Tables[0].Rows[i][0].ToString(), writerpurchase);
                            AddElement("ContactName", dsP.Tables[0].Rows[i][1].ToString(), writerpurchase);
                            AddElement("Bulstat", dsP.Tables[0].Rows[i][2].ToString(), writerpurchase);
                            AddElement("VatNumber", dsP.Tables[0].Rows[i][3].ToString(), writerpurchase);

                            writerpurchase.WriteStartElement("Address");
                            AddElement("Location", dsP.Tables[0].Rows[i][4].ToString(), writerpurchase);
                            AddElement("City", dsP.Tables[0].Rows[i][5].ToString(), writerpurchase);
                            AddElement("Phone", dsP.Tables[0].Rows[i][6].ToString(), writerpurchase);
                            writerpurchase.WriteEndElement();

                            writerpurchase.WriteStartElement("BankAccounts");
                            writerpurchase.WriteStartElement("BankAccount");
                            AddElement("BankName", dsP.Tables[0].Rows[i][7].ToString() + " ", writerpurchase);
                            AddElement("BankCode", dsP.Tables[0].Rows[i][8].ToString() + " ", writerpurchase);
                            AddElement("AccountNumber", " ", writerpurchase);
                            writerpurchase.WriteEndElement();
                            writerpurchase.WriteEndElement();

                            writerpurchase.WriteStartElement("CompanyAccounts");

                            if (this.BoolOption01)
                            {
                                if (OptionList2.Contains("1"))
                                {
                                    this.StringOption0 = dsP.Tables[0].Rows[i]["Note1"].ToString();
                                }
                                else if (OptionList2.Contains("2"))
                                {
                                    this.StringOption0 = dsP.Tables[0].Rows[i]["Note2"].ToString();
                                }
                                else
                                {
                                    this.StringOption0 = " ";
                                }

                                if (OptionList3.Contains("1"))
                                {
                                    this.StringOption1 = dsP.Tables[0].Rows[i]["Note1"].ToString();
                                }
                                else if (OptionList3.Contains("2"))
                                {
                                    this.StringOption1 = dsP.Tables[0].Rows[i]["Note2"].ToString();
                                }
                                else
                                {
                                    this.StringOption1 = " ";
                                }


                            }



                            writerpurchase.WriteStartElement("CompanyAccount");
                            AddElement("AccountNumber", AddSubAccounts(this.StringOption18), writerpurchase);
                            writerpurchase.WriteEndElement();
                            writerpurchase.WriteStartElement("CompanyAccount");
                            AddElement("AccountNumber", AddSubAccounts(this.StringOption19), writerpurchase);
                            writerpurchase.WriteEndElement();

                            writerpurchase.WriteEndElement();
                            writerpurchase.WriteEndElement();
                        }
                    }

                    writerpurchase.WriteEndElement();

                }

                writerpurchase.WriteStartElement("Accountings");
            }

            // The payments file has no Companies section.
            if (OptionList.Contains(payments))
            {
                writerpayment = new XmlTextWriter(unloadpaymentsfile, System.Text.Encoding.UTF8);
                writerpayment.WriteStartDocument(true);
                writerpayment.Formatting = System.Xml.Formatting.Indented;
                writerpayment.Indentation = 2;
                writerpayment.WriteStartElement("TransferData");
                AddElement("xmlns", "urn:Transfer", writerpayment);
                writerpayment.WriteStartElement("Accountings");
            }

            // Routing: doctype 1 goes to purchases and 2 to sales. Payment entries go to the
            // payments file only for the chosen sides: sales payments (opertypes 2, 16, 26 and 27)
            // when sales is chosen, purchase payments (1, 37 and 38) when purchases is chosen, and
            // all payment entries when neither is chosen.
            foreach (accounting acc in resAcc)
            {
                if (OptionList.Contains(purchases) && acc.doctype == 1)
                {
                    acc.Output(writerpurchase);
                }
                if (OptionList.Contains(sales) && acc.doctype == 2)
                {
                    acc.Output(writersales);
                }
                if (OptionList.Contains(payments))
                {
                    if (acc.doctype == 3 || acc.doctype == 4)
                    {
                        if (OptionList.Contains(sales))
                        {
                            if (acc.opertype == 2 || acc.opertype == 16 || acc.opertype == 26 || acc.opertype == 27)
                            {
                                acc.Output(writerpayment);
                            }
                        }
                    }
                }
                if (OptionList.Contains(payments))
                {
                    if (acc.doctype == 3 || acc.doctype == 4)
                    {
                        if (OptionList.Contains(purchases))
                        {
                            if (acc.opertype == 1 || acc.opertype == 37 || acc.opertype == 38)
                            {
                                acc.Output(writerpayment);
                            }
                        }
                    }
                }
                if (OptionList.Contains(payments))
                {
                    if (acc.doctype == 3 || acc.doctype == 4)
                    {
                        if (!OptionList.Contains(purchases) && !OptionList.Contains(sales))
                        {
                            acc.Output(writerpayment);
                        }
                    }
                }
            }

            // Two end calls close Accountings and TransferData, then the document is ended and the
            // file closed.
            if (OptionList.Contains(sales))
            {
                writersales.WriteEndElement();
                writersales.WriteEndElement();
                writersales.WriteEndDocument();
                writersales.Close();
            }

            if (OptionList.Contains(purchases))
            {
                writerpurchase.WriteEndElement();
                writerpurchase.WriteEndElement();
                writerpurchase.WriteEndDocument();
                writerpurchase.Close();
            }

            if (OptionList.Contains(payments))
            {
                writerpayment.WriteEndElement();
                writerpayment.WriteEndElement();
                writerpayment.WriteEndDocument();
                writerpayment.Close();
            }

            #endregion

            // MSTExport stops the server itself; ExportData then sets the final state.
            this.ServerMessage = "Успешен експорт." + "Местоположение на файловете: \r\n" + this.GlobalExchangeFolder;
            StopWorking();
        }
        /// <summary>
        /// Maps a payment type id to the account stored in the matching StringOptionNN setting. It
        /// scans dtPTypes for the text starting with the id padded to six digits, then reads by
        /// reflection the property numbered by that row's position. For example, with rows "000001
        /// A" and "000003 B", pType 3 matches row 2, so StringOption02 is returned. Without a match
        /// it returns StringOption01.
        /// </summary>
        private string PaymentString(int pType)
        {
            #region PaymentTypes

            if (GlobalData.dtPTypes == null)
            {
                GlobalData.dtPTypes = GlobalData.ExecuteDataset("select right('000000' + cast(id as nvarchar),6) + ' ' + name from PaymentTypes order by id").Tables[0];
            }

            int iRow = 0;

            string ret = StringOption01;

            foreach (DataRow dr in GlobalData.dtPTypes.Rows)
            {
                iRow++;

                if (GlobalData.dtPTypes.Rows.Count > 0)
                {
                    string pdesc = dr[0].ToString();
                    // Texts of six characters or fewer are skipped, so the padded id alone cannot
                    // match.
                    if (!string.IsNullOrEmpty(pdesc) && pdesc.Length > 6 && pdesc.StartsWith(pType.ToString("000000")))
                    {

                        PropertyInfo[] ps = this.GetType().GetProperties();
                        PropertyInfo pr = this.GetType().GetProperty("StringOption" + iRow.ToString("00"));

                        // The property name comes from the row position, so the 12th row reads
                        // StringOption12. Every row up to the match is counted, including rows
                        // that do not match.
                        ret = this.GetType().GetProperty("StringOption" + iRow.ToString("00")).GetValue(this).ToString();

                    }
                }
            }
            #endregion

            return ret;
        }

        /// <summary>
        /// Runs one export for the timer or StartWorking. It stops the timer, sets the VAT
        /// constants, checks the database type, fixes the automatic period, calls MSTExport and
        /// then stops the server. The timer is not started again in this method.
        /// </summary>
        private void ExportData()
        {
            string key = "UCDeltaExport";
            try
            {
                myTimer.Stop();
                this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Getting;

                Telbebex.Data.Database.DatabaseTypes dbtype = GlobalData.WHPro.dbApp.DatabaseType;

                // VATPrice on gives vatconst 0 and vatconstinv 1; off gives 1 and 0. MSTExport
                // builds its SQL from these values.
                if (GlobalData.WHPro.config.VATPrice)
                {
                    vatconst = 0;
                    vatconstinv = 1;
                }
                else
                {
                    vatconst = 1;
                    vatconstinv = 0;
                }

                // Only a SQL Server database is supported. Any other type stops the server and
                // shows NoSupportServerMsg.
                if (dbtype != Telbebex.Data.Database.DatabaseTypes.MsSql)
                {
                    base.StopWorking();
                    this.StopWorking();
                    this.myTimer.Stop();
                    MessageBox.Show(NoSupportServerMsg);
                    GC.Collect();
                    return;
                }
                // Automatic mode keeps the time of the last run under the key in Configuration.
                // The first run starts from the earliest opertype 2 date, or from now when the
                // query returns null, and records now. Later runs start from the stored time, and
                // the end is always yesterday.
                if (UseEnter)
                {
                    object val = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Value FROM Configuration WHERE [Key] = '" + key + "'");
                    if (val == null)
                    {
                        val = GlobalData.WHPro.dbApp.ExecuteScalar("SELECT Min(Date) FROM operations WHERE OperType = 2");
                        if (val == null) val = DateTime.Now;
                        this.StartDate = Convert.ToDateTime(val);
                        GlobalData.WHPro.dbApp.ExecuteNonQuery("INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES ('" + key + "','" + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "', 1)");
                    }
                    else this.StartDate = Convert.ToDateTime(val);
                    this.EndDate = DateTime.Now.AddDays(-1);
                }

                this.MSTExport();

                // After a successful export, the stored time becomes now, which is the start of
                // the next automatic period.
                if (UseEnter)
                    GlobalData.WHPro.dbApp.ExecuteNonQuery(string.Format("UPDATE Configuration SET [Value] = '{0}' WHERE [Key] = '{1}'", DateTime.Now, key));

                // MSTExport has already called StopWorking, so this class's StopWorking finds
                // Started false and does not change the state set on this line.
                this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Suspended;
                base.StopWorking();
                this.StopWorking();
                myTimer.Stop();
                GC.Collect();
            }
            catch (Exception ex)
            {
                // Errors are logged and shown in ServerMessage, and the server is stopped.
                Logger.RegisterMessage(this, ex);
                this.ServerMessage = Errormsg + "\r\n" + ex.ToString();
                base.StopWorking();
                this.StopWorking();
                myTimer.Stop();
                GC.Collect();
            }
        }

        /// <summary>
        /// Despite its name, this writes an attribute, not an element, on the element that is
        /// currently open.
        /// </summary>
        private void AddElement(string Element, string Value, XmlTextWriter writer)
        {
            writer.WriteStartAttribute(Element);
            writer.WriteValue(Value);
            writer.WriteEndAttribute();
        }
        #endregion

        #region Server methods

        /// <summary>
        /// Starts the server once. It initialises the database object and nomenclatures and returns
        /// quietly if either fails. It then sets Started and acts by StartTypeGetData: OnlyOnce
        /// exports at once and stops, while the timer modes start myTimer and set the state to
        /// Suspended.
        /// </summary>
        public override void StartWorking()
        {
            try
            {
                base.StartWorking();

                try
                {
                    if (!this.Started)
                    {
                        GlobalData.WHProInit(true);
                        if (GlobalData.WHPro.Init() != WhProInitResult.Success)
                            return;

                        if (!GlobalData.WHPro.LoadNomenclatures(true))
                            return;

                        if (GlobalData.WHPro == null)
                            return;

                        this.Started = true;

                        try
                        {
                            switch (this.StartTypeGetData)
                            {
                                // OnlyOnce ends in the Error state, which is set after ExportData
                                // has finished.
                                case StartTypes.OnlyOnce:
                                    this.ExportData();
                                    this.myTimer.Stop();
                                    base.StopWorking();
                                    this.StopWorking();
                                    this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                                    return;
                                case StartTypes.ByTimer:
                                    // GetDataInterval is in minutes, so 15 gives 900000 ms.
                                    myTimer.Interval = ((this.StartTypeGetData == StartTypes.ByTimer) ? (this.GetDataInterval * 60000) : 60000);
                                    myTimer.Enabled = true;
                                    myTimer.Start();
                                    break;
                                case StartTypes.ByTime:
                                    // The time-of-day and date-time modes poll every second,
                                    // because myTimer_Tick compares the time to the second.
                                    myTimer.Interval = 1000;
                                    myTimer.Enabled = true;
                                    myTimer.Start();
                                    break;
                                case StartTypes.ByDateTime:
                                    myTimer.Interval = 1000;
                                    myTimer.Enabled = true;
                                    myTimer.Start();
                                    break;
                            }
                            Logger.RegisterMessage(this, "Started");
                            GC.Collect();
                        }
                        catch (System.Exception exc)
                        {
                            Logger.RegisterMessage(this, exc);
                            base.ServerMessage = "Error:\r\n" + exc.ToString();
                            this.myTimer.Stop();
                            base.StopWorking();
                            this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                            this.Started = false;
                            return;
                        }
                        this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Suspended;
                    }
                }
                catch (System.Exception exc)
                {
                    Logger.RegisterMessage(this, exc);
                    this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                    this.StopWorking();
                    this.Started = false;
                }
            }
            catch (System.Exception exc)
            {
                Logger.RegisterMessage(this, exc);
            }
        }

        /// <summary>
        /// Stops only a started server: it clears Started, stops the timer, calls the base class
        /// and sets the Error state. On a stopped server, only the final GC.Collect runs.
        /// </summary>
        public override void StopWorking()
        {
            try
            {
                if (this.Started)
                {
                    this.Started = false;
                    myTimer.Stop();
                    GC.Collect();
                    base.StopWorking();
                    Logger.RegisterMessage(this, "Stopped");
                    this.ServerActiveState = TelbebexUtilityCenter.ServerActiveState.Error;
                }
            }
            catch (System.Exception exc)
            {
                Logger.RegisterMessage(this, exc);
            }

            GC.Collect();
        }

        /// <summary>
        /// Returns the server type name, which is also the key for this server's translation table
        /// in Initialize.
        /// </summary>
        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }
        #endregion
    }
}
