/*
 * Shared settings holders and small data types: where saved grid layouts and window states go,
 * what a refund receipt points back to, a fixed list of mail providers' SMTP servers, and the
 * e-mail sender settings. EmailSettings checks its address by parsing it, copies itself field by
 * field and compares by value over all five saved fields.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using System.Xml.Serialization;

namespace Telbebex.Common {
	/// <summary>Rounding of numbers in printed documents (the report engine's rounding steps).</summary>
	public enum RoundingFormat {
		RoundToUnit, RoundToTenth, RoundToHundredth, RoundToThousandth,
		RoundToTenThousandth, RoundToHundredThousandth, RoundToMillionth,
	}

	/// <summary>What a refund receipt points back to.</summary>
	public class RefundParameters {
		public string ReceiptNumber { get; set; }
		public DateTime ReceiptDate { get; set; }
		public string FiscalMemory { get; set; }
		public string UniqueSaleNumber { get; set; }
	}

	/// <summary>Where the grids keep their saved layouts.</summary>
	public static class Serialization {
		public static bool IsSerializationEnabled { get; set; }
		public static string SerializationFolder { get; set; }
		public static int SerializationIndex { get; set; }
		public static string DatabaseName { get; set; }
	}

	/// <summary>Sub-folder (the user's ID) for saved window states.</summary>
	public static class ElementStatePersistency {
		public static string FolderIndex { get; set; }
	}

	/// <summary>A mail provider's SMTP server, known by the domain of its addresses.</summary>
	public class SMTPHost {
		public string Name { get; set; }
		public SmtpClient Smtp { get; set; }

		public SMTPHost(string name, string host, int port, bool ssl) {
			Name = name;
			// Each host builds its own SmtpClient once, here. Hosts is a static list, so every
			// caller shares these clients and any settings changed on them.
			Smtp = new SmtpClient(host, port) { EnableSsl = ssl };
		}
	}

	public static class SMTPHosts {
		/// <summary>
		/// The outlook.com and hotmail.com entries name the same server but hold separate clients.
		/// Every entry turns SSL on, with port 587 or 465.
		/// </summary>
		public static List<SMTPHost> Hosts { get; } = new List<SMTPHost> {
			new SMTPHost("gmail.com", "smtp.gmail.com", 587, true),
			new SMTPHost("outlook.com", "smtp-mail.outlook.com", 587, true),
			new SMTPHost("hotmail.com", "smtp-mail.outlook.com", 587, true),
			new SMTPHost("yahoo.com", "smtp.mail.yahoo.com", 465, true),
			new SMTPHost("abv.bg", "smtp.abv.bg", 465, true),
			new SMTPHost("mail.ru", "smtp.mail.ru", 465, true),
		};
	}
}

namespace Telbebex {
	/// <summary>The sender's mailbox and SMTP server for documents sent by e-mail.</summary>
	public class EmailSettings : ICloneable {
		public string Email { get; set; } = string.Empty;
		public string Password { get; set; } = string.Empty;
		public string SMTPServerHost { get; set; } = string.Empty;
		public int SMTPServerPort { get; set; } = 25;
		public bool SSL { get; set; }

		[XmlIgnore]
		public MailAddress ValidatedEmail {
			// Parses Email anew on each read. A malformed address throws FormatException and an
			// empty or null one throws ArgumentException; both become null, so the default empty
			// Email makes IsEmailValid false.
			get {
				try {
					return new MailAddress(Email);
				} catch (FormatException) {
					return null;
				} catch (ArgumentException) {
					return null;
				}
			}
		}

		[XmlIgnore] public bool IsEmailValid => ValidatedEmail != null;

		public object Clone() => MemberwiseClone();

		public override bool Equals(object obj) => obj is EmailSettings o && o.Email == Email && o.Password == Password
			&& o.SMTPServerHost == SMTPServerHost && o.SMTPServerPort == SMTPServerPort && o.SSL == SSL;
		/// <summary>
		/// Hashes only Email, which stays consistent with Equals because equal settings always have
		/// equal Email.
		/// </summary>
		public override int GetHashCode() => (Email ?? "").GetHashCode();
		/// <summary>
		/// Both null gives true, exactly one null gives false, and otherwise Equals decides.
		/// </summary>
		public static bool operator ==(EmailSettings a, EmailSettings b) => ReferenceEquals(a, b) || (!ReferenceEquals(a, null) && a.Equals(b));
		public static bool operator !=(EmailSettings a, EmailSettings b) => !(a == b);
	}

}
