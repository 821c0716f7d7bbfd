/*
 * Holds the parts of an outgoing email as settable properties: recipient, subject, plain and HTML
 * bodies, attachments and two flags. The constructor starts it with an empty attachment list, and
 * Clone makes a shallow copy.
 */
using System.Net.Mail;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mime;

namespace Telbebex.Common {
	public class EmailFields : ICloneable {
		private string m_To;

		public class Attachment {
			public string FileName;
			public MemoryStream Stream;
			public ContentType Type;

			public Attachment() {
				this.Stream = null;
				// Each attachment starts with no stream and an application/pdf content type, so a
				// caller attaching other content must set Type.
				this.Type = new ContentType("application/pdf");
			}
		}

		private string _To;
		public string To {
			get { return _To; }
			set { _To = value; }
		}

		private string _Subject;
		public string Subject {
			get { return _Subject; }
			set { _Subject = value; }
		}

		private string _Body;
		public string Body {
			get { return _Body; }
			set { _Body = value; }
		}

		private string _HtmlBody;
		public string HtmlBody {
			get { return _HtmlBody; }
			set { _HtmlBody = value; }
		}

		private List<Attachment> _Attachments;
		public List<Attachment> Attachments {
			get { return _Attachments; }
			set { _Attachments = value; }
		}

		private bool _IsMessageBox;
		public bool IsMessageBox {
			get { return _IsMessageBox; }
			set { _IsMessageBox = value; }
		}

		private bool _AddSpecialOffer;
		public bool AddSpecialOffer {
			get { return _AddSpecialOffer; }
			set { _AddSpecialOffer = value; }
		}

		public EmailFields() {
			_Attachments = new List<Attachment>();
			_AddSpecialOffer = false;
		}

		public object Clone() {
			// MemberwiseClone copies references, so a clone shares the original's Attachments
			// list; adding an attachment to one adds it to both.
			return this.MemberwiseClone();
		}
	}
}
