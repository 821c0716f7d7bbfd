/*
 * Talks to an EDI web service through WebRequest. It logs in by signing a nonce with a
 * certificate, and registers the user and the company when the local Configuration table holds no
 * ids for them. It also lists counterparties and incoming documents, and accepts or rejects
 * documents by having the server generate reply documents, then downloading and signing them.
 * Every request runs OpenConnection, then SendRequest (which adds the bearer Token), then
 * ReadResponse, all on the base class's shared Request and Response objects, so calls must not
 * overlap. Many methods clear Error first, map the status code to a MethodResult, and on 401 call
 * LogIn and then call themselves again. ReadDocument saves a document to the exchange folder and
 * AttachSignature signs that saved file, so for any id the two run in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.IO;
using WarehouseProEDIConnector.Helpers;
using WarehouseProEDIConnector.Enums;
using WarehouseProEDIConnector.Models.Data;
using System.Security.Cryptography.X509Certificates;
using WarehouseProEDIConnector.Models.Platforma.Request;
using WarehouseProEDIConnector.Models.Platforma.Response;
using WarehouseProEDIConnector.Models.Data.General;
using System.Windows.Forms;
using Telbebex.Data;
using TelbebexUtilityCenter;
using static Telbebex.Common.CommonModule;
using TelbebexUtilityCenter.Managers;
using Newtonsoft.Json;
using WarehouseProRussianEDIConnector.Forms;
using WarehouseProEDIConnector.Forms;
using WarehouseProRussianEDIConnector;

namespace WarehouseProEDIConnector.Client
{
	public class PlatformaClient : EDIClientBase
	{
		const string TESTPARTNERTOKEN = @"<TEST_PARTNER_TOKEN>";
		/// <summary>
		/// Holds the token obtained with the partner certificate during user registration; it is
		/// only assigned here, and requests send whatever Token holds.
		/// </summary>
		private string TelbebexToken { get; set; }
		/// <summary>
		/// Holds the last token obtained with the user's own certificate.
		/// </summary>
		private string ClientToken { get; set; }

		/// <summary>
		/// Bearer token that SendRequest adds to every request while it is non-null. GetToken
		/// overwrites it for both certificate kinds, so after RegisterUser it holds the partner
		/// token until LogIn's own GetToken(false) call replaces it.
		/// </summary>
		public string Token { get; set; }
		private string XMLString { get; set; }

		/// <summary>
		/// Local time at which the current token expires: now plus the expires-in seconds from the
		/// auth reply. It is only logged here.
		/// </summary>
		private DateTime TokenIsValidTo { get; set; }
		/// <summary>
		/// Message of the last failed call, exposed through LastError; most methods set it to null
		/// before sending their request.
		/// </summary>
		string Error;

		public override string LastError
		{
			get
			{
				return Error;
			}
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

		/// <summary>
		/// Queries documents in 30 consecutive one-day windows, starting six months before now.
		/// Window i runs from now minus six months plus i days to plus i+1 days. Each pass replaces
		/// Response, so the status check after the loop sees only the reply for the last window,
		/// and no document list is parsed.
		/// </summary>
		public override bool GetAllDocumentsByDirectionList()
		{
			Error = null;
			string RequestPath = "/document/public/api/v3/documents/";

			for (Int32 i = 0; i < 30; i++)
			{

				IDictionary<string, string> parameters = new SortedDictionary<string, string>()
				{
					{"created_from", DateTime.UtcNow.AddMonths(-6).AddDays(i).ToString("yyyy-MM-ddTHH:mm:ssZ")},
					{"created_till", DateTime.UtcNow.AddMonths(-6).AddDays(i+1).ToString("yyyy-MM-ddTHH:mm:ssZ")}
				};

				OpenConnection(RequestPath, method: "GET", parameters: parameters);
				SendRequest(ContentType: "application/x-www-form-urlencoded");
				Response = ReadResponse(Encoding.UTF8);
			}

			LogRes(Response);

			if (Response.StatusCode == HttpStatusCode.OK)
			{
				return true;
			}
			else
			{
				ProcessResponseError(Response.Content);
				return false;
			}
		}

		/// <summary>
		/// Looks up subscribers and maps each entry that has details and a name into an SCompany.
		/// The first mapped company is also written into partner, which stays unchanged when none
		/// map. Only non-empty partner_id, INN and KPP become the gid, inn and kpp filters, and
		/// only the first page of up to 100 entries is requested.
		/// </summary>
		public override MethodResult GetInfoByContragent(ref SCompany partner, string partner_id = "", string INN = "", string KPP = "", string OGRN = "")
		{
			Error = null;
			string RequestPath = "/subscriber/public/api/v3/subscribers";

			IDictionary<string, string> parameters = new SortedDictionary<string, string>();
			if (partner_id != String.Empty) { parameters.Add("gid", partner_id); }
			if (INN != string.Empty) { parameters.Add("inn", INN); }
			if (KPP != String.Empty) { parameters.Add("kpp", KPP); }
			parameters.Add("page", "0");
			parameters.Add("page_size", "100");

			OpenConnection(RequestPath, method: "GET", parameters: parameters);
			SendRequest(ContentType: "application/x-www-form-urlencoded");
			Response = ReadResponse(Encoding.UTF8);

			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					var companies = JsonHelper.ToClass<List<CompanyModel>>(Response.Content);
					List<SCompany> companiesList = new List<SCompany>();
					foreach (CompanyModel company in companies)
					{
						SCompany fillComapny = new SCompany();
						if (company.Details != null && company.Details.Name != null)
						{
							// The name is tried as a Person object; when that yields nothing, the
							// entry is forced to type LE so the raw name text becomes CompanyName.
							// For SP and ExSP the parts are joined with spaces: First "A", Middle
							// "B", Last "C" gives "A B C".
							Models.Platforma.Response.Person person = JsonHelper.ToClass<Models.Platforma.Response.Person>(company.Details.Name.ToString());
							if (person == null) { company.Type = ERegistrationType.LE.ToString(); }
							if (company.Type == ERegistrationType.LE.ToString()) { fillComapny.CompanyName = company.Details.Name.ToString(); }
							if (company.Type == ERegistrationType.SP.ToString() ||
								company.Type == ERegistrationType.ExSP.ToString())
							{
								fillComapny.CompanyName = string.Join(" ", person.First, person.Middle, person.Last);
							}
							fillComapny.INN = company.Details.INN;
							fillComapny.KPP = company.Details.KPP;
							fillComapny.OGRN = company.Details.OGRN;
							if (company.Details.Address != null)
							{
								// FullAddress is the country text followed by ZIP, region name,
								// district, settlement, street, house, building and apartment,
								// joined with ", "; null parts become empty slots. City is kept
								// only in its own field.
								fillComapny.Address.FullAddress = String.Join(", ", "Россия", company.Details.Address.ZIP, Common.GetStateName(company.Details.Address.State),
																				company.Details.Address.District, company.Details.Address.Settlement, company.Details.Address.Street,
																				company.Details.Address.House, company.Details.Address.Building, company.Details.Address.Apartment).TrimEnd(',');
								fillComapny.Address.City = company.Details.Address.City;
							}
							// EDIID is the server's numeric id and EDIGID its string gid; LogIn
							// and RegisterCompany copy them into MyCompany to identify the company
							// in later requests.
							fillComapny.EDIID = company.ID;
							fillComapny.EDIGID = company.GID;
							companiesList.Add(fillComapny);

						}
					}
					if (companiesList.Count > 0) partner = companiesList[0];
					return new MethodResult()
					{
						Success = true,
						Error = null,
						Result = companiesList
					};
				// On 401 the method logs in again, which can open certificate and registration
				// dialogs, and then repeats the same query with the same arguments. A failed login
				// ends with an authorization error instead.
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success)
					{
						return GetInfoByContragent(ref partner, partner_id, INN, KPP, OGRN);
					}
					else
					{
						return new MethodResult()
						{
							Success = false,
							Error = "Неудачная авторизация"
						};
					}
				default:
					ProcessResponseError(Response.Content);
					return new MethodResult()
					{
						Success = false,
						Error = Error
					};
			}
		}

		/// <summary>
		/// Runs the same subscriber query as GetInfoByContragent, filtered by INN only. Mapped
		/// companies are appended to the caller's listCompanies, which must be non-null and is not
		/// cleared first. Only LE and SP entries get a CompanyName here; other types leave it
		/// unset.
		/// </summary>
		public MethodResult GetRegisteredCompanies(ref List<SCompany> listCompanies, string INN)
		{
			Error = null;
			string RequestPath = "/subscriber/public/api/v3/subscribers";

			IDictionary<string, string> parameters = new SortedDictionary<string, string>();
			if (INN != string.Empty) { parameters.Add("inn", INN); }
			parameters.Add("page", "0");
			parameters.Add("page_size", "100");

			OpenConnection(RequestPath, method: "GET", parameters: parameters);
			SendRequest(ContentType: "application/x-www-form-urlencoded");
			Response = ReadResponse(Encoding.UTF8);

			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					List<CompanyModel> Companies = JsonHelper.ToClass<List<CompanyModel>>(Response.Content);
					foreach (CompanyModel company in Companies)
					{
						SCompany fillComapny = new SCompany();
						if (company.Details != null && company.Details.Name != null)
						{
							Models.Platforma.Response.Person person = JsonHelper.ToClass<Models.Platforma.Response.Person>(company.Details.Name.ToString());
							if (person == null) { company.Type = ERegistrationType.LE.ToString(); }

							if (company.Type == ERegistrationType.LE.ToString()) { fillComapny.CompanyName = company.Details.Name.ToString(); }
							if (company.Type == ERegistrationType.SP.ToString())
							{
								fillComapny.CompanyName = string.Join(" ", person.First, person.Middle, person.Last);
							}
							fillComapny.INN = company.Details.INN;
							fillComapny.KPP = company.Details.KPP;
							fillComapny.OGRN = company.Details.OGRN;
							if (company.Details.Address != null)
							{
								fillComapny.Address.FullAddress = String.Join(", ", "Россия", company.Details.Address.ZIP, Common.GetStateName(company.Details.Address.State),
																				company.Details.Address.District, company.Details.Address.Settlement, company.Details.Address.Street,
																				company.Details.Address.House, company.Details.Address.Building, company.Details.Address.Apartment).TrimEnd(',');
								fillComapny.Address.City = company.Details.Address.City;
							}
							fillComapny.EDIID = company.ID;
							fillComapny.EDIGID = company.GID;
							listCompanies.Add(fillComapny);
						}
					}
					// Result stays null; the companies reach the caller only through
					// listCompanies.
					return new MethodResult()
					{
						Success = true,
						Error = null
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success)
					{
						return GetRegisteredCompanies(ref listCompanies, INN);
					}
					else
					{
						return new MethodResult()
						{
							Success = false,
							Error = "Неудачная авторизация"
						};
					}
				default:
					ProcessResponseError(Response.Content);
					return new MethodResult()
					{
						Success = false,
						Error = Error
					};
			}
		}

		/// <summary>
		/// Lists documents addressed to the own company (recipient_id is MyCompany.EDIGID),
		/// optionally filtered by status, labeled goods and formalized types, and maps each item
		/// into a DocumentModel.
		/// </summary>
		public override MethodResult GetAllDocumentsByEventsList(EDocumentStatus status, bool onlyFormalized, DateTime dateFrom, DateTime dateTo, bool onlyLabeled = false, int currentPage = 1, int pageSize = 20)
		{
			// currentPage в нашей системе The number of the page being returned is between 1 and N. 
			Error = null;
			string RequestPath = "/document/public/api/v3/documents";
			// The caller's page numbers start at 1 and the server's at 0. currentPage 3 is sent as
			// page 2, and 0 or negative values are clamped to 1 and sent as page 0.
			currentPage = currentPage >= 1 ? currentPage : 1;
			IDictionary<string, string> parameters = new SortedDictionary<string, string>();
			// When both dates are equal, the window is widened backwards to 30 days earlier plus
			// 10 hours. Both at 15:00 on some day gives 01:00 twenty-nine days earlier, because 15
			// + 10 hours rolls into the next day. Only that date counts, since the time digits in
			// the format below are literal.
			dateFrom = dateFrom == dateTo ? dateFrom.AddDays(-30).AddHours(10) : dateFrom;
			parameters.Add("created_from", dateFrom.ToString("yyyy-MM-ddT00:00:00Z"));
			// EDocumentStatus.All and any unlisted value add no status filter, so documents of
			// every status are returned.
			switch (status)
			{
				case EDocumentStatus.New:
					parameters.Add("status", "NEW");
					break;
				case EDocumentStatus.Accepted:
					parameters.Add("status", "ACCEPTED");
					break;
				case EDocumentStatus.Rejected:
					parameters.Add("status", "REJECTED");
					break;
				case EDocumentStatus.All:
					break;
				default:
					break;
			}
			parameters.Add("page", (currentPage - 1).ToString());
			parameters.Add("page_size", pageSize.ToString());
			// created_till uses a literal end-of-day time, so the whole of dateTo's date is
			// included.
			parameters.Add("created_till", dateTo.ToString("yyyy-MM-ddT23:59:59Z"));
			parameters.Add("recipient_id", Common.MyCompany.EDIGID);
			if (onlyLabeled) { parameters.Add("labeled_goods", "true"); }
			// The type filter always lists the formalized title types; UNFORMALIZED is added only
			// when onlyFormalized is false.
			if (onlyFormalized)
			{
				parameters.Add("type", "SELLER_TITLE, CUSTOMER_TITLE, NEW_SELLER_TITLE, COR_SELLER_TITLE, COR_CUSTOMER_TITLE, TRADE_SELLER_TITLE, TRADE_CUSTOMER_TITLE");
			}
			else
			{
				parameters.Add("type", "SELLER_TITLE, CUSTOMER_TITLE, NEW_SELLER_TITLE, COR_SELLER_TITLE, COR_CUSTOMER_TITLE, TRADE_SELLER_TITLE, TRADE_CUSTOMER_TITLE, UNFORMALIZED");
			}

			OpenConnection(RequestPath, method: "GET", parameters: parameters);
			SendRequest(ContentType: "application/x-www-form-urlencoded");
			Response = ReadResponse(Encoding.UTF8);

			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					// Each item gets fresh Sender, Invoice and Seller objects so the copies below
					// have targets. item.Sender is read without a check and must be present in
					// every entry of the reply.
					var signatory = JsonHelper.ToClass<List<DocumentFlowModel>>(Response.Content);
					List<DocumentModel> docList = new List<DocumentModel>();
					foreach (var item in signatory)
					{
						DocumentModel doc = new DocumentModel();
						doc.Sender = new Recipient();
						doc.Invoice = new Models.Data.Invoice();
						doc.Invoice.Seller = new Models.Data.Buyer();
						doc.ID = item.ID.ToString();
						doc.Type = item.Type;
						doc.Status = item.Status;
						doc.FileId = item.FileId;
						doc.Sender.ID = item.Sender.ID;
						doc.Created = item.Created;
						if (item.Invoice != null)
						{
							// Missing invoice parts are defaulted before copying. An absent seller
							// or buyer becomes an empty object, Sum and Vat become 0, Num becomes
							// "0", and Date becomes the current local time as text. So when an
							// invoice exists, these four never reach DocumentModel as null.
							if (item.Invoice.Seller == null) item.Invoice.Seller = new Models.Platforma.Response.Buyer();
							if (item.Invoice.Buyer == null) item.Invoice.Buyer = new Models.Platforma.Response.Buyer();
							if (item.Invoice.Sum == null) item.Invoice.Sum = 0;
							if (item.Invoice.Vat == null) item.Invoice.Vat = 0;
							if (item.Invoice.Date == null) item.Invoice.Date = DateTime.Now.ToString();
							if (item.Invoice.Num == null) item.Invoice.Num = "0";

							doc.Acct = item.Invoice.Num;
							doc.Invoice.Date = item.Invoice.Date;
							doc.Invoice.Seller.Inn = item.Invoice.Seller.Inn;
							doc.Invoice.Seller.Kpp = item.Invoice.Seller.Kpp;
							doc.Invoice.Seller.Type = item.Invoice.Seller.Type;
							doc.Invoice.Sum = (double?)item.Invoice.Sum;
							doc.Invoice.Vat = (double?)item.Invoice.Vat;
							doc.Invoice.Seller.Name = item.Invoice.Seller.Name;
							// For an SP seller the name field holds a person object; it is parsed
							// into Person, and Name keeps the raw value.
							if (doc.Invoice.Seller.Type == ERegistrationType.SP.ToString())
							{
								var name = JsonHelper.ToClass<Models.Platforma.Response.Person>(doc.Invoice.Seller.Name.ToString());
								doc.Invoice.Seller.Person = new Models.Data.Person();
								doc.Invoice.Seller.Person.First = name.First;
								doc.Invoice.Seller.Person.Middle = name.Middle;
								doc.Invoice.Seller.Person.Last = name.Last;
							}
						}
						docList.Add(doc);
					}
					return new MethodResult()
					{
						Success = true,
						Error = null,
						Result = docList
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success)
					{
						// The retry receives the already widened dateFrom, which now differs from
						// dateTo, so the window is not widened a second time.
						return GetAllDocumentsByEventsList(status, onlyFormalized, dateFrom, dateTo, onlyLabeled, currentPage, pageSize);
					}
					else
					{
						return new MethodResult()
						{
							Success = false,
							Error = "Неудачная авторизация"
						};
					}
				default:
					ProcessResponseError(Response.Content);
					return new MethodResult()
					{
						Success = false,
						Error = Error
					};
			}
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

		public void ForDebug()
		{
			return;
		}

		/// <summary>
		/// Logs in with a certificate chosen through X509 and, on first use, registers the user and
		/// the company on the server. Each step's result is stored in the Configuration table under
		/// the current local user id, so later logins skip the dialogs. Common.CurrentUser and
		/// Common.MyCompany are filled as side effects.
		/// </summary>
		public override LoginState LogIn()
		{
			Error = null;
			MethodResult res;
			try
			{
				// A cancelled choice, or any exception while loading the certificate, ends the
				// login as CertificateSelectionCanceled.
				X509.Load();
				if (!X509.Loaded) { return LoginState.CertificateSelectionCanceled; }
			}
			catch (Exception ex)
			{
				Logger.RegisterMessage(this, ex);
				return LoginState.CertificateSelectionCanceled;
			}
			ForDebug();
			// The certificate's signatory details seed CurrentUser; the registration form below
			// replaces the e-mail and adds the phone.
			Common.CurrentUser.FirstName = X509.Signatory.FirstName;
			Common.CurrentUser.LastName = X509.Signatory.LastName;
			Common.CurrentUser.MiddleName = X509.Signatory.MiddleName;
			Common.CurrentUser.INN = X509.Signatory.INN;
			Common.CurrentUser.Position = X509.Signatory.Position;
			Common.CurrentUser.SNILS = X509.Signatory.SNILS;
			Common.CurrentUser.EMail = X509.Signatory.Email;
			UserRegistrationForm userReg;
			// A stored user id of 0, which is also what GetEDIUserID returns when no row exists,
			// means the user has never registered. The form collects contact data, RegisterUser
			// creates the account using the partner token, and the returned id is inserted as
			// PlatformaUserID. A 409 from the server yields id -1, which is stored as is and
			// resolved later through JoinUser.
			if (GetEDIUserID() == 0)
			{
				userReg = new UserRegistrationForm();
				if (userReg.ShowDialog() == DialogResult.Cancel)
				{
					Error = "Регистрация пользователя прервана";
					return LoginState.Failed;
				}
				Common.CurrentUser.EMail = userReg.Email;
				Common.CurrentUser.Phone = userReg.Phone;
				// When the certificate carries no position, the fixed Russian text for an
				// individual entrepreneur is used as the position.
				Common.CurrentUser.Position = Common.CurrentUser.Position == null ? "Индивидуальный предприниматель" : Common.CurrentUser.Position;
				userReg.Dispose();
				res = RegisterUser();
				if (!res.Success)
				{
					LogRes(res.Error);
					return LoginState.Failed;
				}
				// Int64.Parse throws if Result is not numeric; RegisterUser returns either the new
				// user id or -1.
				Common.CurrentUser.EDIID = Int64.Parse(res.Result.ToString());
				TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES ('PlatformaUserID', '" + Common.CurrentUser.EDIID.ToString() + "', " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString() + ")");
			}
			else { LogRes("UserExists. EDIID:" + Common.CurrentUser.EDIID.ToString()); }

			// The user token is requested with the clock shift starting at -120 seconds. Login
			// fails here if no token is obtained; on success Token holds the user token for the
			// company steps below.
			res = GetToken(false, -120);
			LogRes("GetUserToken:" + res.Success.ToString());
			if (res.Success)
			{
				// CompanyIsRegistered needs both the PlatformaCompanyID and PlatformaCompanyGID
				// rows; if either is missing, the whole company flow runs again.
				if (!CompanyIsRegistered())
				{
					// MyCompany is prefilled from the certificate before the company form is
					// shown; RegisterCompany later sends whatever MyCompany holds.
					Common.MyCompany.INN = X509.Signatory.INN;
					Common.MyCompany.CompanyName = X509.Signatory.CompanyName;
					Common.MyCompany.OGRN = X509.Signatory.OGRN;
					Common.MyCompany.FullName.First = X509.Signatory.FirstName;
					Common.MyCompany.FullName.Middle = X509.Signatory.MiddleName;
					Common.MyCompany.FullName.Last = X509.Signatory.LastName;
					CompanyRegistrationForm companyReg = new CompanyRegistrationForm();
					if (companyReg.ShowDialog() == DialogResult.Cancel)
					{
						Error = "Регистрация организации прервана";
						return LoginState.Failed;
					}
					SCompany company = new SCompany();

					// Companies already registered under the same INN are offered for selection,
					// and choosing one adopts its ids. Cancelling the choice, or finding none,
					// registers a new subscriber instead. If the lookup itself fails, neither
					// happens and MyCompany's ids stay as they were.
					res = GetInfoByContragent(ref company, INN: Common.MyCompany.INN);
					if (res.Success)
					{
						List<SCompany> result = (List<SCompany>)res.Result;
						LogRes("CompaniesList.Count = " + result.Count.ToString());
						if (result.Count > 0)
						{
							ChooseAlreadyRegisteredCompanyForm childForm = new ChooseAlreadyRegisteredCompanyForm();
							childForm.CompaniesList = result;
							if (childForm.ShowDialog() == DialogResult.OK)
							{
								Common.MyCompany.EDIID = childForm.CompanyEDIID;
								Common.MyCompany.EDIGID = childForm.CompanyEDIGID;
							}
							else
							{
								res = RegisterCompany();
								if (!res.Success)
								{
									LogRes(res.Error);
									return LoginState.Failed;
								}
							}
						}
						else
						{
							res = RegisterCompany();
							if (!res.Success)
							{
								LogRes(res.Error);
								return LoginState.Failed;
							}
						}
					}

					// The id is saved only when it is not -1, which RegisterCompany sets when a
					// conflicting subscriber cannot be found; otherwise the message is logged. A
					// missing row keeps CompanyIsRegistered false, so the company flow repeats on
					// the next login.
					if (Common.MyCompany.EDIID != -1)
					{
						TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(
							"INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES ('PlatformaCompanyID', '"
							+ Common.MyCompany.EDIID.ToString()
							+ "', " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString()
							+ ")");
					}
					else
					{
						Error = "Mycompany.EDIID = 0!";
						Logger.RegisterMessage(this, Error);
					}

					if (Common.MyCompany.EDIGID != null && Common.MyCompany.EDIGID.Length > 0)
					{
						TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(
							"INSERT INTO Configuration ([Key], [Value], [UserID]) VALUES ('PlatformaCompanyGID', '"
							+ Common.MyCompany.EDIGID.ToString().Replace("'", "''")
							+ "', " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString()
							+ ")");
					}
					else
					{
						Error = "Mycompany.EDIGID.Length = 0!";
						Logger.RegisterMessage(this, Error);
					}

					// Adds the user to the company's members; when CurrentUser.EDIID is -1,
					// JoinUser first resolves the real id.
					res = JoinUser(Common.MyCompany.EDIGID, Common.CurrentUser.EDIID.ToString());
					if (!res.Success)
					{
						LogRes(res.Error);
						return LoginState.Failed;
					}
				}
				else { LogRes("Company exists: " + WarehouseProEDIConnector.Common.MyCompany.EDIID.ToString()); }
			}
			else { return LoginState.Failed; }
			return LoginState.Success;
		}

		/// <summary>
		/// Builds JSON holding a random nonce and a Unix timestamp in seconds moved by shift. It
		/// signs that JSON with the partner certificate (registration) or the user's certificate
		/// and exchanges the base64 signature for a token. On success the token is returned in
		/// Result and stored in Token.
		/// </summary>
		private MethodResult GetToken(bool registration = false, int shift = -120)
		{
			try
			{
				Error = null;
				// With the clock at 1000000000 seconds since 1970 and shift -120, Ts is
				// "999999880". Convert.ToInt64 rounds the fractional seconds to a whole number.
				var auth = new AuthModel
				{
					Nonce = Guid.NewGuid().ToString(),
					Ts = Convert.ToInt64(DateTime.UtcNow.Subtract(new DateTime(1970, 1, 1)).TotalSeconds + shift).ToString()
				};
				var base64NonceTs = Encoding.UTF8.GetBytes(JsonHelper.FromClass(auth));
				byte[] signed;
				// Registration signs with the partner certificate and stores the result as
				// TelbebexToken; otherwise the user's certificate is used and the token becomes
				// ClientToken. Both paths overwrite Token, which every later request sends.
				if (registration)
				{
					signed = X509.MakeSignatureTelbebex(base64NonceTs);
					LogRes("Сертификат Telbebex:" + Convert.ToBase64String(signed));
				}
				else { signed = X509.MakeSignature(base64NonceTs); }
				if (signed == null)
				{
					return new MethodResult()
					{
						Success = false,
						Error = "Ошибка при подписи строки для входа"
					};
				}
				Response = RequestAuth(Convert.ToBase64String(signed));
				LogRes(Response);

				if (Response.StatusCode == HttpStatusCode.OK)
				{
					Token = JsonHelper.ToClass<AuthSuccessModel>(Response.Content).AccessToken;
					// ExpiresIn is taken as seconds; the reply content is parsed a second time to
					// read it.
					TokenIsValidTo = DateTime.Now.AddSeconds(JsonHelper.ToClass<AuthSuccessModel>(Response.Content).ExpiresIn);
					if (registration)
					{
						Logger.RegisterMessage(this, "\nTelbebexToken: ***");
						this.TelbebexToken = Token;
					}
					else { Logger.RegisterMessage(this, "\nToken: ***,\nValidTo:" + TokenIsValidTo.ToString("dd.MM.yyyy HH:mm:ss")); this.ClientToken = Token; }
					return new MethodResult()
					{
						Success = true,
						Result = Token
					};
				}
				else
				{
					ProcessResponseError(Response.Content);
					// Clock-skew handling applies when the server's message mentions both "nonce"
					// and "expired": the request is repeated with shift 10 seconds higher.
					// Attempts therefore run -120, -110, … up to 130, 26 in all. If the attempt at
					// 130 also fails, the user is told to synchronize the clock and the failure is
					// returned.
					if (Error.ToLower().Contains("nonce") && Error.ToLower().Contains("expired"))
					{
						if (shift <= 120)
							return GetToken(registration, shift + 10);
						else
							System.Windows.Forms.MessageBox.Show("Расхождение во времени между компьютером и сервером!\nВыполните синхронизацию часов на компьютере!", System.Windows.Forms.Application.ProductName,
								MessageBoxButtons.OK, MessageBoxIcon.Error);
					}

					return new MethodResult()
					{
						Success = false,
						Error = Error
					};
				}
			}
			catch (Exception e)
			{
				Logger.RegisterMessage(this, e.Message);
				return new MethodResult()
				{
					Success = false,
					Error = e.Message
				};
			}
		}

		/// <summary>
		/// Returns the PlatformaUserID stored for the current local user and also copies it into
		/// CurrentUser.EDIID. 0 means no row, which LogIn treats as an unregistered user. A stored
		/// -1 is returned as -1, so it does not trigger registration again.
		/// </summary>
		private long GetEDIUserID()
		{
			var res = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(
				@"SELECT [Value] 
									FROM Configuration 
									WHERE 1=1
									AND [Key] LIKE 'PlatformaUserID' 
									AND UserID = " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString());
			if (res == null) { return 0; }
			else
			{
				Common.CurrentUser.EDIID = Int64.Parse(res.ToString());
				return Int64.Parse(res.ToString());
			}
		}

		/// <summary>
		/// Returns true only when both the company id and gid rows exist for the current local
		/// user, and then loads both values into MyCompany. Int64.Parse throws if the stored id is
		/// not numeric.
		/// </summary>
		private bool CompanyIsRegistered()
		{
			var res = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(
				@"SELECT [Value] 
									FROM Configuration 
									WHERE 1=1
									AND [Key] LIKE 'PlatformaCompanyID' 
									AND UserID = " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString());
			if (res == null) { return false; }
			var res1 = TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar(
				@"SELECT [Value] 
									FROM Configuration 
									WHERE 1=1
									AND [Key] LIKE 'PlatformaCompanyGID'
									AND UserID = " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString());
			if (res1 == null) { return false; }
			else
			{
				Common.MyCompany.EDIID = Int64.Parse(res.ToString());
				Common.MyCompany.EDIGID = res1.ToString();
				return true;
			}
		}

		/// <summary>
		/// Posts the form fields grant_type=signature and the base64 signature to the token
		/// endpoint and returns the shared Response. If Token is already set, SendRequest also
		/// attaches it as a bearer header.
		/// </summary>
		private RequestResult RequestAuth(string signature)
		{
			if (signature == null)
				throw new ArgumentNullException("signature");

			string RequestPath = @"/security/public/api/v3/oauth/token";

			IDictionary<string, string> parameters = new SortedDictionary<string, string>()
			{
				{"grant_type", "signature"},
				{"signature", signature}
			};

			OpenConnection(RequestPath, method: "POST");
			PostByteArray = Encoding.UTF8.GetBytes(PrepareParameters(ref parameters));
			SendRequest(ContentType: "application/x-www-form-urlencoded", PostByteArray: PostByteArray);
			var res = ReadResponse(Encoding.UTF8);
			return res;
		}

		public override LoginState LogOut()
		{
			throw new NotImplementedException();
		}

		public override void ArchiveExchangeFolder()
		{
			Common.MakeArchive("IN");
		}

		public override bool PrepareAction(string UUID)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// Downloads a document's XML content, decoded as Windows-1251, and writes it to
		/// ExchangeFolderIN + UUID + ".xml". AttachSignature reads that file back, so it must run
		/// after this method for the same id.
		/// </summary>
		public override MethodResult ReadDocument(string UUID)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/documents/" + UUID + @"/content";

			OpenConnection(RequestPath, method: "GET");
			SendRequest(Accept: "application/xml");
			Response = ReadResponse(Encoding.GetEncoding(1251));

			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					// append is false, so an earlier download of the same id is replaced.
					using (StreamWriter s = new StreamWriter(Common.ExchangeFolderIN + UUID + ".xml", false, Encoding.GetEncoding(1251)))
						s.Write(Response.Content);
					return new MethodResult()
					{
						Success = true,
						DocumentID = UUID
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return ReadDocument(UUID);
					return new MethodResult()
					{
						Success = false,
						Error = "Неудачная авторизация!"
					};
				// 406 is returned with Success true plus an error text, so callers that check only
				// Success go on to their next step.
				case HttpStatusCode.NotAcceptable:
					Error = "Документ " + UUID + " не найден";
					return new MethodResult()
					{
						Success = true,
						Error = Error
					};
				// Any other status gets a fixed message asking for support analysis; the reply
				// body is only logged.
				default:
					Error = "Неизвестная ошибка. Нужен анализ ответа техподдержкой.";
					return new MethodResult()
					{
						Success = false,
						Error = Error
					};
			}
		}

		/// <summary>
		/// Signs the XML saved by ReadDocument. The file text is re-encoded as Windows-1251, a
		/// detached PKCS#7 signature is generated over those bytes, and the raw signature is sent
		/// as the PUT body. A missing file makes File.ReadAllText throw before the request is sent.
		/// </summary>
		public MethodResult AttachSignature(String UUID)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/documents/" + UUID + @"/signature";

			OpenConnection(RequestPath, method: "PUT");
			PostByteArray = X509.GenerateDetachedP7S(Encoding.GetEncoding(1251).GetBytes(File.ReadAllText(Common.ExchangeFolderIN + UUID + ".xml", Encoding.GetEncoding(1251))));
			SendRequest(ContentType: "application/octet-stream", PostByteArray: PostByteArray);
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					return new MethodResult()
					{
						Success = true
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return AttachSignature(UUID);
					else
					{
						Error = "Ошибка при подписывании документа!";
						return new MethodResult()
						{
							Success = false,
							Error = Error,
							DocumentID = UUID
						};
					}
				case HttpStatusCode.NotAcceptable:
					Error = "strDocumentWasNotFound";
					return new MethodResult()
					{
						Success = false,
						Error = Error,
						DocumentID = UUID
					};
				// Other statuses leave Error null, so the caller gets a failure without a message.
				default:
					Error = null;
					return new MethodResult()
					{
						Success = false,
						Error = Error,
						DocumentID = UUID
					};
			}
		}

		/// <summary>
		/// Fetches the document flow for one id (first page, up to 20 entries) and returns the raw
		/// JSON text in Result; AcceptDocument and RejectDocument parse it.
		/// </summary>
		public MethodResult ReadHistory(String UUID)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/document-flows";

			IDictionary<string, string> parameters = new SortedDictionary<string, string>();
			parameters.Add("page", "0");
			parameters.Add("page_size", "20");
			parameters.Add("id", UUID);
			OpenConnection(RequestPath, method: "GET", parameters: parameters);
			SendRequest(ContentType: "application/x-www-form-urlencoded");
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					return new MethodResult()
					{
						Success = true,
						Result = Response.Content
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return ReadHistory(UUID);
					else
					{
						Error = "Ошибка при чтении истории документа!";
						return new MethodResult()
						{
							Success = false,
							Error = Error,
							DocumentID = UUID
						};
					}
				case HttpStatusCode.NotAcceptable:
					Error = "strDocumentWasNotFound";
					return new MethodResult()
					{
						Success = false,
						Error = Error,
						DocumentID = UUID
					};
				default:
					ProcessResponseError(Response.Content);
					return new MethodResult()
					{
						Success = false,
						Error = Error,
						DocumentID = UUID
					};
			}
		}

		/// <summary>
		/// Accepts an incoming document. Unless signedUPD is true, it first has the buyer title
		/// created, then downloads and signs it, and does the same for the notification for UUID.
		/// Both steps treat DocumentID "-1", a 409 from the server, as already done. It then walks
		/// the document history and signs a notification for each signed DP_PDOTPR child.
		/// </summary>
		public override MethodResult AcceptDocument(string UUID, bool signedUPD = false)
		{
			MethodResult MethodResult;
			string Num = string.Empty;
			if (!signedUPD)
			{
				//Получение титула
				MethodResult = GetCustomerTitle(UUID);
				if (!MethodResult.Success)
				{
					LogRes(MethodResult.Error);
					return new MethodResult()
					{
						Success = false,
						Error = "Ошибка генерирования Титула Покупателя",
						DocumentID = UUID
					};
				}
				// "-1" means the title already exists, so reading and signing it are skipped.
				if (MethodResult.DocumentID != "-1")
				{
					//Чтение, подписание титула
					bool TitleSigned = ReadDocument(MethodResult.DocumentID).Success;
					LogRes("Чтение титула " + MethodResult.DocumentID);
					// A failed read or signature of the title stops acceptance before the
					// notification step.
					TitleSigned = TitleSigned && AttachSignature(MethodResult.DocumentID).Success;
					LogRes("Подписание титула " + MethodResult.DocumentID);
					if (!TitleSigned)
						return new MethodResult()
						{
							Success = false,
							Error = "Ошибка подписания Титула Покупателя",
							DocumentID = UUID
						};
				}
				else
					LogRes("Титул подписан, пропускаем");
				//Получение id квитанции
				LogRes("Генерирование квитанции");
				MethodResult = GetNotificationID(UUID.ToString());
				if (!MethodResult.Success)
				{
					LogRes(MethodResult.Error);
					return new MethodResult()
					{
						Success = false,
						Error = "Ошибка генерирования Квитанции к УПД",
						DocumentID = UUID
					};
				}
				// A numeric notification id is downloaded and signed; a non-numeric one ends with
				// a parse error whose DocumentID is the value received.
				if (MethodResult.DocumentID != "-1")
				{
					Num = MethodResult.DocumentID.ToString();
					LogRes("Квитанция:" + Num);
					long check;
					if (long.TryParse(Num, out check))
					{
						LogRes("Чтение квитанции:" + Num);
						bool NotificationSigned = ReadDocument(Num).Success;
						LogRes("Подписание квитанции:" + Num);
						NotificationSigned = NotificationSigned && AttachSignature(Num).Success;
						if (!NotificationSigned)
							return new MethodResult()
							{
								Success = false,
								Error = "Ошибка подписания Квитанции к УПД",
								DocumentID = UUID
							};
						Logger.RegisterMessage(this, "Successful signature: " + UUID);
					}
					else return new MethodResult()
					{
						Success = false,
						Error = "Notification parse error: " + UUID,
						DocumentID = Num
					};
				}
			}

			LogRes("Чтение истории документа:" + UUID);
			MethodResult = ReadHistory(UUID);
			if (!MethodResult.Success)
			{
				LogRes(MethodResult.Error);
				return new MethodResult()
				{
					Success = false,
					Error = "Ошибка при чтении цепочки документов по " + UUID
				};
			}
			List<string> Invoices = new List<string>();
			// The history is searched three levels below each root entry: children, grandchildren
			// and great-grandchildren. Entries whose type is DP_PDOTPR and whose status is SIGNED
			// in any letter case are collected. Root entries themselves and any deeper levels are
			// not checked.
			foreach (DocumentFlowModel DocumentModel in JsonHelper.ToClass<DocumentFlowModel[]>(MethodResult.Result.ToString()))
			{
				if (DocumentModel.Slaves != null)
				{
					foreach (DocumentFlowModel Model2 in DocumentModel.Slaves)
					{
						if (Model2.Slaves != null)
						{
							foreach (DocumentFlowModel Model3 in Model2.Slaves)
							{
								if (Model3.Slaves != null)
								{
									foreach (DocumentFlowModel Model4 in Model3.Slaves)
									{
										if (Model4.Type == "DP_PDOTPR" && Model4.Status.ToUpper() == "SIGNED")
											Invoices.Add(Model4.ID.ToString());
									}
								}
								if (Model3.Type == "DP_PDOTPR" && Model3.Status.ToUpper() == "SIGNED")
									Invoices.Add(Model3.ID.ToString());
							}
						}
						if (Model2.Type == "DP_PDOTPR" && Model2.Status.ToUpper() == "SIGNED")
							Invoices.Add(Model2.ID.ToString());
					}
				}
			}
			// Finding no matching children still counts as success, because the title and
			// notification steps above are complete.
			if (Invoices.Count == 0)
			{
				LogRes("Нет данных для подписывания!");
				return new MethodResult()
				{
					Success = true,
					DocumentID = UUID
				};
			}
			//Подписание всех дочерних документов
			foreach (string item in Invoices)
			{
				// For each child the document is downloaded and its notification requested; "-1"
				// means the notification exists and the child is skipped. A failed or non-numeric
				// notification id stops the loop and reports that child's id.
				LogRes("Чтение документа:" + item);
				ReadDocument(item);
				MethodResult = GetNotificationID(item.ToString());
				Num = MethodResult.DocumentID.ToString();
				LogRes("Получение номера квитанции:" + Num);
				if (MethodResult.Success && Num == "-1") continue;
				long check;
				bool NumLongSuccess = long.TryParse(Num, out check);
				if (MethodResult.Success && NumLongSuccess)
				{
					LogRes("Чтение квитанции:" + Num);
					ReadDocument(Num);
					LogRes("Подписание квитанции:" + Num);
					AttachSignature(Num);
					Logger.RegisterMessage(this, "Successful signature: " + UUID);
				}
				else
					return new MethodResult()
					{
						Success = false,
						Error = "Неуспешная генерация квитанции ",
						DocumentID = item
					};
			}
			return new MethodResult()
			{
				Success = true,
				DocumentID = UUID
			};
		}

		/// <summary>
		/// Rejects a document. It has the rejection notice created with the given reason, downloads
		/// and signs it, then downloads and signs the notification for UUID. Then, as in
		/// AcceptDocument, it signs notifications for the signed DP_PDOTPR children found in the
		/// history.
		/// </summary>
		public override MethodResult RejectDocument(string UUID, string reason)
		{
			string Num = string.Empty;
			MethodResult MethodResult = GetRejectionNotification(UUID, reason);
			if (!MethodResult.Success)
			{
				LogRes(MethodResult.Error);
				return new MethodResult()
				{
					Success = false,
					Error = "Ошибка генерирования Уведомления об Уточнении",
					DocumentID = UUID
				};
			}
			// ReadDocument runs before AttachSignature so the signature covers the notice just
			// downloaded.
			ReadDocument(MethodResult.DocumentID);
			AttachSignature(MethodResult.DocumentID);

			MethodResult = GetNotificationID(UUID.ToString());
			if (!MethodResult.Success)
			{
				LogRes(MethodResult.Error);
				return new MethodResult()
				{
					Success = false,
					Error = "Ошибка генерирования Квитанции к УОУ",
					DocumentID = UUID
				};
			}
			Num = MethodResult.DocumentID.ToString();
			long check;
			// "-1" from GetNotificationID means the notification already exists, so it is not
			// downloaded or signed again.
			if (Num == "-1") LogRes("Квитанция подписана, пропускаем");
			else if (long.TryParse(Num, out check))
			{
				ReadDocument(Num);
				AttachSignature(Num);
				Logger.RegisterMessage(this, "Successful signature: " + UUID);
			}
			else return new MethodResult()
			{
				Success = false,
				Error = "Ошибка парсинга квитанции: " + UUID,
				DocumentID = Num
			};
			MethodResult = ReadHistory(UUID);
			if (!MethodResult.Success)
			{
				LogRes(MethodResult.Error);
				return new MethodResult()
				{
					Success = false,
					Error = "Ошибка при чтении цепочки документов по " + UUID
				};
			}
			List<string> Invoices = new List<string>();
			foreach (DocumentFlowModel DocumentModel in JsonHelper.ToClass<DocumentFlowModel[]>(MethodResult.Result.ToString()))
			{
				if (DocumentModel.Slaves != null)
				{
					foreach (DocumentFlowModel Model2 in DocumentModel.Slaves)
					{
						if (Model2.Slaves != null)
						{
							foreach (DocumentFlowModel Model3 in Model2.Slaves)
							{
								if (Model3.Slaves != null)
								{
									foreach (DocumentFlowModel Model4 in Model3.Slaves)
									{
										if (Model4.Type == "DP_PDOTPR" && Model4.Status.ToUpper() == "SIGNED")
											Invoices.Add(Model4.ID.ToString());
									}
								}
								if (Model3.Type == "DP_PDOTPR" && Model3.Status.ToUpper() == "SIGNED")
									Invoices.Add(Model3.ID.ToString());
							}
						}
						if (Model2.Type == "DP_PDOTPR" && Model2.Status.ToUpper() == "SIGNED")
							Invoices.Add(Model2.ID.ToString());
					}
				}
			}
			//Подписание всех дочерних документов
			foreach (string item in Invoices)
			{
				ReadDocument(item);
				MethodResult = GetNotificationID(item.ToString());
				Num = MethodResult.DocumentID.ToString();
				if (MethodResult.Success && long.TryParse(Num, out check))
				{
					ReadDocument(Num);
					AttachSignature(Num);
					Logger.RegisterMessage(this, "Successful signature: " + UUID);
				}
				else
					return new MethodResult()
					{
						Success = false,
						Error = "Неуспешная генерация квитанции ",
						DocumentID = item
					};
			}
			return new MethodResult()
			{
				Success = true,
				DocumentID = UUID
			};
		}

		/// <summary>
		/// Asks the server to create the receipt notification for a document, sending the
		/// signatory's name and position as JSON, and returns the new document's id in DocumentID.
		/// A 409 returns success with "-1", meaning the notification already exists; failures
		/// return an empty DocumentID.
		/// </summary>
		public MethodResult GetNotificationID(string UUID)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/documents/" + UUID + @"/notification";
			var signature = new NotificationSignatureModel
			{
				Person = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
				{
					First = WarehouseProEDIConnector.Helpers.X509.Signatory.FirstName,
					Middle = WarehouseProEDIConnector.Helpers.X509.Signatory.MiddleName,
					Last = WarehouseProEDIConnector.Helpers.X509.Signatory.LastName
				},
				Position = WarehouseProEDIConnector.Helpers.X509.Signatory.Position,
			};
			OpenConnection(RequestPath, method: "PUT");
			PostByteArray = Encoding.UTF8.GetBytes(JsonHelper.FromClass(signature));
			SendRequest(ContentType: "application/json;charset=UTF-8", PostByteArray: PostByteArray);
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					// The reply is parsed as a document flow entry and only its ID is used.
					var NotificationId = JsonHelper.ToClass<DocumentFlowModel>(Response.Content);
					return new MethodResult()
					{
						Success = true,
						DocumentID = NotificationId.ID.ToString()
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return GetNotificationID(UUID);
					Error = "Ошибка при чтении квитанции документа!";
					break;
				case HttpStatusCode.Conflict:
					return new MethodResult()
					{
						Success = true,
						DocumentID = "-1"
					};
				default:
					ProcessResponseError(Response.Content);
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error,
				DocumentID = string.Empty,
				Result = string.Empty
			};
		}

		/// <summary>
		/// Creates the server account for the current user. It first obtains the partner token
		/// through GetToken(true), which also replaces Token. It then posts the certificate data
		/// with the user's name, e-mail, phone, position and SNILS. Success returns the new id in
		/// Result; a 409 returns success with -1, which LogIn stores and JoinUser later resolves.
		/// </summary>
		public MethodResult RegisterUser()
		{
			Error = null;
			MethodResult MethodResult = GetToken(true, -120);
			if (Common.ExtendedLog) LogRes("GetTelbebexToken: " + MethodResult.Success.ToString());
			if (!MethodResult.Success)
			{
				LogRes(MethodResult.Error);
				return new MethodResult()
				{
					Success = false,
					Error = MethodResult.Error
				};
			}
			string RequestPath = "/security/public/api/v3/partner/users";
			var user = new WarehouseProEDIConnector.Models.Platforma.Request.NewUserModel
			{
				Certificate = X509.Data,
				User = new WarehouseProEDIConnector.Models.Platforma.Request.User
				{
					Email = Common.CurrentUser.EMail,
					FullName = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
					{
						First = Common.CurrentUser.FirstName,
						Middle = Common.CurrentUser.MiddleName,
						Last = Common.CurrentUser.LastName
					},
					Phone = Common.CurrentUser.Phone,
					Position = Common.CurrentUser.Position,
					SNILS = Common.CurrentUser.SNILS
				}
			};
			OpenConnection(RequestPath, method: "POST");
			PostByteArray = Encoding.UTF8.GetBytes(JsonHelper.FromClass(user));
			SendRequest(ContentType: "application/json;charset=UTF-8", PostByteArray: PostByteArray);
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					var User = JsonHelper.ToClass<WarehouseProEDIConnector.Models.Platforma.Response.NewUserModel>(Response.Content);
					return new MethodResult()
					{
						Success = true,
						Result = User.ID
					};
				// 401 is not retried here; it ends as a failure with an authorization message.
				case HttpStatusCode.Unauthorized:
					Error = "Авторизация не пройдена.";
					break;
				case HttpStatusCode.Conflict:
					Error = null;
					return new MethodResult()
					{
						Success = true,
						Result = -1
					};
				default:
					ProcessResponseError(Response.Content);
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error
			};
		}

		/// <summary>
		/// Registers MyCompany as a new subscriber and copies the returned id and gid into
		/// MyCompany. GetOfferSignature runs while the object below is built, before
		/// OpenConnection, so its own request on the shared Request and Response objects finishes
		/// first.
		/// </summary>
		private MethodResult RegisterCompany()
		{
			Error = null;
			string RequestPath = "/subscriber/public/api/v3/subscribers";
			var subscriber = new NewCompanyModel
			{
				Type = Common.MyCompany.RegistrationType.ToString(),
				Details = new NewCompanyDetails
				{
					INN = Common.MyCompany.INN,
					KPP = Common.MyCompany.KPP,
					OGRN = Common.MyCompany.OGRN,
					TaxBranch = Common.MyCompany.TaxBranch,
					Address = new global::WarehouseProEDIConnector.Models.Platforma.Request.Address
					{
						Apartment = Common.MyCompany.Address.Apartment,
						Building = Common.MyCompany.Address.Building,
						City = Common.MyCompany.Address.City,
						District = Common.MyCompany.Address.District,
						House = Common.MyCompany.Address.House,
						Settlement = Common.MyCompany.Address.Settlement,
						Street = Common.MyCompany.Address.Street,
						State = Common.MyCompany.Address.State.ToString(),
						ZIP = Common.MyCompany.Address.ZIP
					}
				},
				OFferAcceptance = new OfferAcceptance
				{
					Person = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
					{
						First = Common.CurrentUser.FirstName,
						Middle = Common.CurrentUser.MiddleName,
						Last = Common.CurrentUser.LastName
					},
					Signature = GetOfferSignature()
				},
			};
			// Name is plain text for LE and a person object for SP. For any other type it stays
			// null and, since nulls are ignored below, is left out of the JSON.
			if (Common.MyCompany.RegistrationType == ERegistrationType.LE) { subscriber.Details.Name = Common.MyCompany.CompanyName.ToString(); }
			if (Common.MyCompany.RegistrationType == ERegistrationType.SP)
			{
				subscriber.Details.Name = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
				{
					First = Common.MyCompany.FullName.First,
					Middle = Common.MyCompany.FullName.Middle,
					Last = Common.MyCompany.FullName.Last
				};
			}
			OpenConnection(RequestPath, method: "POST");
			// Null and default values are omitted from the body, so empty address parts, zeros and
			// false values are not sent at all.
			PostByteArray = Encoding.UTF8.GetBytes(JsonHelper.FromClass(subscriber, false, new JsonSerializerSettings() { NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore }));
			SendRequest(ContentType: "application/json;charset=UTF-8", PostByteArray: PostByteArray);
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.Created:
					var res = JsonHelper.ToClass<CompanyModel>(Response.Content);
					// Both ids go into MyCompany here; LogIn then writes them to the Configuration
					// table.
					Common.MyCompany.EDIID = res.ID;
					Common.MyCompany.EDIGID = res.GID;
					return new MethodResult()
					{
						Success = true,
						Result = res.ID,
						DocumentID = res.GID
					};
				case HttpStatusCode.Unauthorized:
					Error = "Ошибка при регистрации компании";
					break;
				// 409 means a matching subscriber exists, so it is looked up by INN and its ids
				// adopted, with -1 and an empty gid when none is found. The lookup replaces
				// Response and Error, and this branch reports success either way.
				case HttpStatusCode.Conflict:
					Error = null;
					SCompany company = new SCompany();
					GetInfoByContragent(ref company, INN: Common.MyCompany.INN);
					Common.MyCompany.EDIID = (company.EDIID > 0) ? company.EDIID : -1;
					Common.MyCompany.EDIGID = (company.EDIGID != null) ? company.EDIGID : string.Empty;
					return new MethodResult()
					{
						Success = true,
						Result = Common.MyCompany.EDIID,
						DocumentID = Common.MyCompany.EDIGID
					};
				default:
					ProcessResponseError(Response.Content);
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error
			};
		}

		/// <summary>
		/// Downloads the offer document, saves it as offer.pdf in the exchange folder, and returns
		/// a base64 detached signature over it. The content is read as Windows-1251 text and
		/// encoded back to bytes with the same code page before signing. Any non-OK status returns
		/// an empty string with Error cleared.
		/// </summary>
		private string GetOfferSignature()
		{
			Error = null;
			string RequestPath = @"/subscriber/public/api/v3/offer";

			OpenConnection(RequestPath, method: "GET");
			SendRequest(Accept: "application/pdf");
			Response = ReadResponse(Encoding.GetEncoding(1251));
			LogRes(Response);
			if (Response.StatusCode == HttpStatusCode.OK)
			{
				using (StreamWriter s = new StreamWriter(Common.ExchangeFolderIN + "offer.pdf", false, Encoding.GetEncoding(1251)))
					s.Write(Response.Content);
				var offer = Encoding.GetEncoding(1251).GetBytes(Response.Content);
				return Convert.ToBase64String(X509.GenerateDetachedP7S(offer));
			}
			Error = null;
			return string.Empty;
		}

		/// <summary>
		/// Adds the user to the subscriber's members. A UserID of "-1", which comes from a 409
		/// during user registration, is first tried as "me". If that returns a user id, the id goes
		/// into CurrentUser and the PlatformaUserID row is updated; otherwise the request is made
		/// with the id as given.
		/// </summary>
		private MethodResult JoinUser(string CompanyGID, string UserID)
		{
			Error = null;
			if (UserID == "-1")
			{
				MethodResult res = JoinUser(CompanyGID, "me");
				if (res.Success && res.Result != null)
				{
					Common.CurrentUser.EDIID = Int64.Parse(res.Result.ToString());
					TelbebexUtilityCenter.GlobalData.WHPro.dbApp.ExecuteScalar("UPDATE Configuration SET [value] = '" + Common.CurrentUser.EDIID.ToString()
						+ "' WHERE [key] = 'PlatformaUserID' AND [UserID] = " + TelbebexUtilityCenter.GlobalData.WHPro.users.User.ID.ToString());
					return new MethodResult()
					{
						Success = true
					};
				}
			}
			string RequestPath = @"/subscriber/public/api/v3/subscribers/" + CompanyGID + @"/members/" + UserID;

			OpenConnection(RequestPath, method: "PUT");
			SendRequest(ContentType: "application/json;charset=UTF-8");
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);
			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					// The user id from the reply is returned as text in Result; the "me" branch
					// above parses it back to a number.
					var SubscriberJoin = JsonHelper.ToClass<SubscriberJoinModel>(Response.Content);
					return new MethodResult()
					{
						Success = true,
						Result = SubscriberJoin.userID.ToString()
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return JoinUser(CompanyGID, UserID);
					Error = "Неудачная авторизация";
					break;
				// 404 counts as success with no Result, so a "me" call that ends here makes the
				// outer call go on with "-1".
				case HttpStatusCode.NotFound:
					Error = String.Empty;
					return new MethodResult()
					{
						Success = true
					};
				default:
					ProcessResponseError(Response.Content);
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error
			};
		}

		/// <summary>
		/// Asks the server to generate the buyer title for document UUID, dated today in local time
		/// and naming the signatory and position. The new title's id is returned in both Result and
		/// DocumentID. A 409 gives success with "-1", meaning the title exists; other statuses fail
		/// without a message.
		/// </summary>
		public MethodResult GetCustomerTitle(string UUID)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/documents/" + UUID + @"/acceptance";
			var signature = new AcceptanceSignatureModel
			{
				AcceptanceDate = DateTime.Now.ToString("yyyy-MM-dd"),
				Name = new Name
				{
					Value = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
					{
						First = global::WarehouseProEDIConnector.Helpers.X509.Signatory.FirstName,
						Middle = global::WarehouseProEDIConnector.Helpers.X509.Signatory.MiddleName,
						Last = global::WarehouseProEDIConnector.Helpers.X509.Signatory.LastName
					},
					Position = global::WarehouseProEDIConnector.Helpers.X509.Signatory.Position,
				}
			};

			OpenConnection(RequestPath, method: "PUT");
			SendRequest(ContentType: "application/json;charset=UTF-8", PostByteArray: Encoding.UTF8.GetBytes(JsonHelper.FromClass(signature)));
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					var CustomerTitle = JsonHelper.ToClass<DocumentFlowModel>(Response.Content);
					return new MethodResult()
					{
						Success = true,
						Result = CustomerTitle.ID.ToString(),
						DocumentID = CustomerTitle.ID.ToString()
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return GetCustomerTitle(UUID);
					Error = "Неудачная авторизация";
					break;
				case HttpStatusCode.Conflict:
					return new MethodResult()
					{
						Success = true,
						DocumentID = "-1"
					};
				default:
					Error = null;
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error,
				DocumentID = UUID
			};
		}

		/// <summary>
		/// Asks the server to create a rejection notice with the given reason and the signatory's
		/// name and position, and returns its id. Unlike GetCustomerTitle there is no 409 branch,
		/// so a conflict ends as a failure without a message.
		/// </summary>
		public MethodResult GetRejectionNotification(string UUID, string reason)
		{
			Error = null;
			string RequestPath = @"/document/public/api/v3/documents/" + UUID + @"/rejection";
			var signature = new RejectionSignatureModel
			{
				Reason = reason,
				Signer = new Signer
				{
					Person = new global::WarehouseProEDIConnector.Models.Platforma.Request.Person
					{
						First = global::WarehouseProEDIConnector.Helpers.X509.Signatory.FirstName,
						Middle = global::WarehouseProEDIConnector.Helpers.X509.Signatory.MiddleName,
						Last = global::WarehouseProEDIConnector.Helpers.X509.Signatory.LastName
					},
					Position = WarehouseProEDIConnector.Helpers.X509.Signatory.Position,
				}
			};
			OpenConnection(RequestPath, method: "PUT");
			SendRequest(ContentType: "application/json;charset=UTF-8", PostByteArray: Encoding.UTF8.GetBytes(JsonHelper.FromClass(signature)));
			Response = ReadResponse(Encoding.UTF8);
			LogRes(Response);

			switch (Response.StatusCode)
			{
				case HttpStatusCode.OK:
					var RejectionTitle = JsonHelper.ToClass<DocumentFlowModel>(Response.Content);
					return new MethodResult()
					{
						Success = true,
						Result = RejectionTitle.ID.ToString(),
						DocumentID = RejectionTitle.ID.ToString()
					};
				case HttpStatusCode.Unauthorized:
					if (LogIn() == LoginState.Success) return GetRejectionNotification(UUID, reason);
					Error = "Неудачная авторизация";
					break;
				default:
					Error = null;
					break;
			}
			return new MethodResult()
			{
				Success = false,
				Error = Error,
				DocumentID = UUID
			};
		}
		/// <summary>
		/// Completes the request that OpenConnection opened. Content-Type and Accept are set only
		/// when given, the bearer token is added whenever Token is set, and the body is written
		/// with its Content-Length. The body is logged decoded as UTF-8, binary bodies included.
		/// </summary>
		public override void SendRequest(string ContentType = "", string Accept = "", byte[] PostByteArray = null)
		{
			LogRes("Request:" + Request.RequestUri.AbsoluteUri);
			if (ContentType != string.Empty) { Request.ContentType = ContentType; }
			if (Accept != string.Empty) { Request.Accept = Accept; }
			if (Token != null) { Request.Headers.Add("Authorization", "Bearer " + Token); LogRes("Token: ***"); }
			if (PostByteArray != null)
			{
				LogRes("Body:" + Encoding.UTF8.GetString(PostByteArray));
				Request.ContentLength = PostByteArray.Length;
				try
				{
					DataStream = Request.GetRequestStream();
					DataStream.Write(PostByteArray, 0, PostByteArray.Length);
					DataStream.Close();
				}
				catch (WebException ex)
				{
					throw ex;
				}
				catch (Exception ex)
				{
					throw ex;
				}
			}
		}
		/// <summary>
		/// Reads the reply into the shared Response object and returns that same object, so a later
		/// request overwrites what an earlier caller received. Error statuses (4xx and 5xx) arrive
		/// as a WebException with status ProtocolError, and their body is read from the exception's
		/// response.
		/// </summary>
		public override RequestResult ReadResponse(Encoding encoding)
		{
			try
			{
				using (var ps = Request.GetResponse() as HttpWebResponse)
				{
					HttpWebResponse rps = ps;
					using (var sr = new StreamReader(ps.GetResponseStream(), encoding))
					{
						sr.Peek();
						Response.StatusCode = rps.StatusCode;
						Response.StatusDescription = "Status Description = " + rps.StatusDescription + "\n\r";
						Response.Content = sr.ReadToEnd();
					}
				}
			}
			catch (WebException WebErr)
			{
				if (WebErr.Status == WebExceptionStatus.ProtocolError)
				{
					WebResponse objResponse = WebErr.Response;
					using (objResponse)
					{
						HttpWebResponse htr = (HttpWebResponse)objResponse;
						try
						{
							// The error body is read with StreamReader's default UTF-8 decoding,
							// not with the encoding argument.
							Reader = new StreamReader(objResponse.GetResponseStream());
							using (Reader)
							{
								Response.StatusCode = htr.StatusCode;
								Response.StatusDescription = "Status Description = " + htr.StatusDescription + "\n\r";
								Response.Content = Reader.ReadToEnd();
							}
						}
						catch (Exception ex)
						{
							Logger.RegisterMessage(this, ex);
						}
					}
				}
				// DNS, TLS and other network failures are mapped to 400 so callers take the
				// default error branch.
				if (WebErr.Status != WebExceptionStatus.ProtocolError)
				{
					Response.StatusCode = HttpStatusCode.BadRequest;
					Response.Content = String.Empty;
					Response.StatusDescription = "Status Description = " + WebErr.ToString() + "\n\r";
					Response.StatusDescription = String.Empty;
				}
			}
			return Response;
		}

		public override bool RestoreDocument(string UUID)
		{
			throw new NotImplementedException();
		}
		public PlatformaClient() : base()
		{
			// An empty PlatformaAddress setting falls back to the built-in default host.
			BaseAddress = new Uri(Common.PlatformaAddress.Length > 0 ? Common.PlatformaAddress : "https://edo.platformaofd.ru");
		}

		/// <summary>
		/// Turns an error body into Error. It first tries the body as a document-API error
		/// (Message), then as an auth error (ErrorDescription), and if neither yields a text, the
		/// raw body becomes the message. Parse failures are logged, and the next form is tried.
		/// </summary>
		private void ProcessResponseError(string Content)
		{
			LogRes(Content);
			try
			{
				var errors = JsonHelper.ToClass<GetDocumentsErrorModel>(Content);
				Error = errors.Message;
				if (Error != null) return;
			}
			catch (Exception e)
			{
				Logger.RegisterMessage(this, e);
			}
			try
			{
				var errors = JsonHelper.ToClass<AuthErrorModel>(Content);
				Error = errors.ErrorDescription;
				if (Error != null) return;
			}
			catch (Exception e)
			{
				Logger.RegisterMessage(this, e);
			}
			Error = Content;
		}

		public override string ToString()
		{
			return "Платформа ЭДО";
		}
	}
}
