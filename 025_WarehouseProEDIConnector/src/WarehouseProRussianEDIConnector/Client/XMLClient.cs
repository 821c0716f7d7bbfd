/*
 * Reads XML files from the inbound exchange folder and turns them into document models for the EDI
 * connector. Most other operations either throw NotImplementedException or return success without
 * touching any file. GetAllDocumentsByEventsList scans Common.ExchangeFolderIN oldest first and
 * reads each .xml file as Windows-1251. It deserializes each into RootClass, renames it to its
 * FileID and maps it into a DocumentModel, or prefixes unreadable ones with "Corrupted".
 * GetInfoByContragent fills a partner from the seller section of Common.CurrentXML, so that must
 * already hold a parsed document. ArchiveExchangeFolder archives the IN folder through
 * Common.MakeArchive and asks first when more than one file waits.
 */
using System;
using System.Collections.Generic;
using System.IO;
using WarehouseProEDIConnector;
using WarehouseProEDIConnector.Models.Data;
using WarehouseProEDIConnector.Models.Data.General;
using WarehouseProEDIConnector.Models.Data.XMLSerializer;
using System.Windows.Forms;
using TelbebexUtilityCenter.Managers;

namespace WarehouseProRussianEDIConnector.Client
{
    public class XMLClient : WarehouseProEDIConnector.Client.EDIClientBase
    {      
        /// <summary>
        /// Backs LastError; GetAllDocumentsByEventsList resets it to null on each call.
        /// </summary>
        private string Error;
        public override string LastError
        {
            get { return Error; }
        }

        /// <summary>
        /// Reports success without changing or moving any file.
        /// </summary>
        public override MethodResult AcceptDocument(string UUID, bool signedUPD = false)
        {
            return new MethodResult() { Success = true };
        }

        public override bool AddAttachment()
        {
            throw new NotImplementedException();
        }

        public override bool CreateNewDocument()
        {
            throw new NotImplementedException();
        }

        public override bool DeleteDocument(string UUID)
        {
            throw new NotImplementedException();
        }

        public override bool ExecuteAction(string UUID)
        {
            throw new NotImplementedException();
        }

        public override bool GetAllDocumentsByDirectionList()
        {
            throw new NotImplementedException();
        }

        public override MethodResult GetAllDocumentsByEventsList(EDocumentStatus status, bool onlyFormalized, DateTime dateFrom, DateTime dateTo, bool onlyLabeled = false, int CurrentPage = 0, int PageSize = 20)
        {
            Error = null;
            List<DocumentModel> docs = new List<DocumentModel>();
            DirectoryInfo dirinfo = new DirectoryInfo(Common.ExchangeFolderIN);
            // Returns subdirectories as well as files; only entries whose extension is .xml, in
            // any letter case, are processed below.
            FileSystemInfo[] files = dirinfo.GetFileSystemInfos();
            // Ascending LastWriteTime, so the oldest file is handled first; Array.Sort is not
            // stable, so entries with equal times come out in no set order.
            Array.Sort(files, delegate (FileSystemInfo a, FileSystemInfo b)
            {
                return a.LastWriteTime.CompareTo(b.LastWriteTime);
            });

            foreach(FileSystemInfo FSInfo in files)
            {
                if(Path.GetExtension(FSInfo.FullName).ToLower().Equals(".xml"))
                {
                    // A null result is taken as a failed parse; the cast assumes DeserializeXML
                    // returns a RootClass or null.
                    RootClass doc = (RootClass)Common.DeserializeXML(typeof(RootClass), File.ReadAllText(FSInfo.FullName, System.Text.Encoding.GetEncoding(1251)));
                    if(doc == null)
                    {
                        Logger.RegisterMessage(this, "Возникла ошибка при чтении схемы УПД: " + FSInfo?.ToString());
                        // The name check stops repeated prefixes: "a.xml" becomes "Corrupteda.xml"
                        // once, and later scans log it again but leave the name as is.
                        if(!Path.GetFileName(FSInfo.FullName).ToLower().Contains("corrupted"))
                        {
                            File.Move(FSInfo.FullName, FSInfo.FullName.Replace(Path.GetFileName(FSInfo.FullName), "Corrupted" + Path.GetFileName(FSInfo.FullName)));
                        }
                    }
                    else
                    {
                        string fullName = FSInfo.FullName;
                        // Renames the file to its FileID when they differ and FileID holds no
                        // invalid file-name characters. For example, "in_01.xml" with FileID "X_1"
                        // becomes "X_1.xml". fullName follows the new path so the rename below
                        // targets the file that now exists.
                        if (doc.FileID != Path.GetFileNameWithoutExtension(FSInfo.FullName) && IsPlainFileName(doc.FileID))
                            File.Move(FSInfo.FullName, fullName = FSInfo.FullName.Replace(Path.GetFileName(FSInfo.FullName), doc.FileID + ".xml"));

                        // A document that carries BuyerInformation is logged and renamed like an
                        // unreadable one and is left out of the result.
                        if (doc.BuyerInformation != null )
                        {
                            Logger.RegisterMessage(this, "Возникла ошибка при чтении схемы УПД: " + FSInfo?.ToString());
                            if (!Path.GetFileName(fullName).ToLower().Contains("corrupted"))
                            {
                                File.Move(fullName, fullName.Replace(Path.GetFileName(fullName), "Corrupted" + Path.GetFileName(fullName)));
                            }
                        }
                        else
                        {
                            DocumentModel item = new DocumentModel();
                            item.Invoice = new WarehouseProEDIConnector.Models.Data.Invoice();
                            item.Invoice.Seller = new Buyer();
                            // "ON_NSCHFDOPPR" is the default type, and a packing-list KND switches
                            // it to "DP_TOVTORGPR".
                            item.Type = "ON_NSCHFDOPPR";
                            if (doc.Document.KND == EDocumentType.PackingList)
                            {
                                item.Type = "DP_TOVTORGPR";
                                // Fresh objects replace whatever these held and are filled from
                                // the packing-list header and totals. This lets the mapping below
                                // read both document kinds through the same DocumentInformation
                                // and InvoiceTable paths.
                                doc.Document.DocumentInformation = new DocumentInformation();
                                doc.Document.InvoiceTable = new InvoiceTable();
                                doc.Document.InvoiceTable.PaymentInformation = new PaymentInformation();
                                doc.Document.InvoiceTable.PaymentInformation.TotalSumVAT = new TotalSumVAT();
                                doc.Document.DocumentInformation.InvoiceNumber = doc.Document.PackingList.Header.DateAndNumber.InvoiceNumber;
                                doc.Document.DocumentInformation.InvoiceDate = doc.Document.PackingList.Header.DateAndNumber.InvoiceDate;
                                doc.Document.DocumentInformation.SellerInformation = doc.Document.PackingList.Header.Participants.SellerInformation;
                                doc.Document.InvoiceTable.PaymentInformation.TotalWithVAT = doc.Document.PackingList.Details.Total.TotalWithVAT;
                                doc.Document.InvoiceTable.PaymentInformation.TotalSumVAT.Value = doc.Document.PackingList.Details.Total.TotalSumVAT;
                            }
                            item.ID = doc.FileID;
                            // Every listed document gets status "SENT", and ID and FileId both
                            // take FileID.
                            item.Status = "SENT";
                            item.FileId = doc.FileID;
                            item.Sender = new Recipient { ID = doc.InformationAboutEDISenderCollection.SenderID };
                            item.Acct = doc.Document.DocumentInformation.InvoiceNumber;
                            // The date must be exactly two-digit day, two-digit month and
                            // four-digit year joined by dots. Any other form throws
                            // FormatException, which leaves the whole listing and skips the files
                            // not yet reached.
                            item.Created = DateTime.ParseExact(doc.Document.DocumentInformation.InvoiceDate, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture);
                            // "LE" when a Company block exists, otherwise "SP". In the "SP" case
                            // the Individual block is dereferenced on the following lines.
                            item.Invoice.Seller.Type = doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Company != null ? "LE" : "SP";
                            item.Invoice.Date = DateTime.ParseExact(doc.Document.DocumentInformation.InvoiceDate, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("dd.MM.yyyy");
                            item.Invoice.Seller.Inn = item.Invoice.Seller.Type == "LE" ? doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Company.INN : doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.INN;
                            // KPP is filled only for "LE"; "SP" sellers get an empty string.
                            item.Invoice.Seller.Kpp = item.Invoice.Seller.Type == "LE" ? doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Company.KPP : string.Empty;
                            item.Invoice.Sum = doc.Document.InvoiceTable.PaymentInformation.TotalWithVAT;
                            item.Invoice.Vat = doc.Document.InvoiceTable.PaymentInformation.TotalSumVAT.Value;
                            // An individual's name is joined as last, first, middle with spaces.
                            // string.Join treats a null part as empty, so last "A", first "B" and
                            // a null middle give "A B ".
                            item.Invoice.Seller.Name = doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Company != null ? doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Company.Name : string.Join(" ", doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.LastName, doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.FirstName, doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.MiddleName);
                            // ERegistrationType.SP.ToString() yields the enum member name, so this
                            // matches the "SP" set above, and only such sellers get a Person.
                            if (item.Invoice.Seller.Type == WarehouseProEDIConnector.Models.Data.General.ERegistrationType.SP.ToString())
                            {
                                item.Invoice.Seller.Person = new Person();
                                item.Invoice.Seller.Person.First = doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.FirstName;
                                item.Invoice.Seller.Person.Last = doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.LastName;
                                item.Invoice.Seller.Person.Middle = doc.Document.DocumentInformation.SellerInformation.IdentificationInformation.Individual.FullName.MiddleName;
                            }                                               
                            docs.Add(item);
                        }                        
                    }
                }                
            }
            // Result holds a List<DocumentModel>, which is empty when no file qualifies.
            return new MethodResult() { Success = true, Error = null, Result = docs };
        }

        /// <summary>
        /// True for null, or for a name that contains no character from
        /// Path.GetInvalidFileNameChars. A FileID with a path separator or another such character
        /// therefore leaves the file under its old name.
        /// </summary>
        private static bool IsPlainFileName(string name)
        {
            return name == null || name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0;
        }

        public override MethodResult GetInfoByContragent(ref SCompany partner, string partner_id = "", string INN = "", string KPP = "", string OGRN = "")
        {
            // Throws NullReferenceException if CurrentXML or its seller section is missing.
            // partner, passed by ref, must already have a non-null Address.
            var seller = Common.CurrentXML.Document.DocumentInformation.SellerInformation;

            // If neither address form is present, FullAddress keeps its previous value.
            if (seller.Address.AddressText != null)
            {
                partner.Address.FullAddress = seller.Address.AddressText.Address;
            }
            // This runs after the text form, so when both forms exist the Russian structured
            // address wins.
            if (seller.Address.AddressRussia != null)
            {
                // Pipe-joined with a fixed "643" first, then ZIP, region code, district,
                // settlement, street, house, building and apartment. Null fields become empty
                // segments, so ZIP "101000" and region 77 with nothing else give
                // "643|101000|77||||||".
                partner.Address.FullAddress = string.Join("|", 643.ToString(), seller.Address.AddressRussia.ZIPCode, seller.Address.AddressRussia.RegionCode.ToString(), seller.Address.AddressRussia.District, seller.Address.AddressRussia.Settlement, seller.Address.AddressRussia.Street, seller.Address.AddressRussia.House, seller.Address.AddressRussia.Building, seller.Address.AddressRussia.Apartment);
            }
            // The company values are used when a Company block exists, and the individual's
            // otherwise, as in the listing.
            partner.INN = seller.IdentificationInformation.Company != null ? seller.IdentificationInformation.Company.INN : seller.IdentificationInformation.Individual.INN;
            partner.KPP = seller.IdentificationInformation.Company != null ? seller.IdentificationInformation.Company.KPP : string.Empty;
            partner.CompanyName = seller.IdentificationInformation.Company != null ? seller.IdentificationInformation.Company.Name : string.Join(" ", seller.IdentificationInformation.Individual.FullName.LastName, seller.IdentificationInformation.Individual.FullName.FirstName, seller.IdentificationInformation.Individual.FullName.MiddleName);
            return new MethodResult() { Success = true };
        }

        public override void GetListAllEmployee()
        {
            throw new NotImplementedException();
        }

        public override void GetListOfAccounts()
        {
            throw new NotImplementedException();
        }

        public override bool HideDocument(string UUID)
        {
            throw new NotImplementedException();
        }

        public override WarehouseProEDIConnector.Enums.LoginState LogIn()
        {
            throw new NotImplementedException();
        }

        public override WarehouseProEDIConnector.Enums.LoginState LogOut()
        {
            throw new NotImplementedException();
        }

        public override void ArchiveExchangeFolder()
        {
            // GetFiles counts only top-level files, not subdirectories. With zero or one file, the
            // folder is archived without asking.
            if(Directory.GetFiles(Common.ExchangeFolderIN).Length > 1)
            {
                MessageBoxManager.Yes = "Да";
                MessageBoxManager.No = "Нет";
                // MessageBoxManager is set up and registered only for the span of this dialog and
                // unregistered right after it closes.
                MessageBoxManager.Register();

                // The default button is No, so pressing Enter skips the archive; the archive runs
                // only on Yes.
                if (MessageBox.Show("Папка с входящими файлами содержит более одного документа. Выполнить архивацию?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                    Common.MakeArchive("IN");

                MessageBoxManager.Unregister();
            }
            else
                Common.MakeArchive("IN");
        }

        public override bool PrepareAction(string UUID)
        {
            throw new NotImplementedException();
        }

        public override MethodResult ReadDocument(string UUID)
        {
            // Only echoes the UUID back as DocumentID.
            return new MethodResult() { Success = true, DocumentID = UUID };
        }

        public override RequestResult ReadResponse(System.Text.Encoding en)
        {
            throw new NotImplementedException();
        }

        public override MethodResult RejectDocument(string UUID, string reason)
        {
            // Reports success without any file change.
            return new MethodResult() { Success = true };
        }

        public override bool RestoreDocument(string UUID)
        {
            throw new NotImplementedException();
        }

        public override void SendRequest(string ContentType, string Accept = "", byte[] PostByteArray = null)
        {
            throw new NotImplementedException();
        }

        public override string ToString()
        {
            return "Импорт из XML";
        }
    }
}
