using System;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace WarehouseProEDIConnector.Helpers
{
    /// <summary>
    /// The signer's certificate, named by the settings (thumbprint or subject name) in the user's
    /// personal store, its owner (Signatory) and its CMS signatures.
    /// </summary>
    public static class X509
    {
        public class SignatoryInfo
        {
            public string FirstName, LastName, MiddleName, INN, Position, SNILS, Email, CompanyName, OGRN;
        }

        public static string ThumbPrint { get; set; }
        public static X509Certificate2 Certificate { get; private set; }
        public static bool Loaded { get { return Certificate != null; } }
        public static SignatoryInfo Signatory { get; private set; } = new SignatoryInfo();

        /// <summary>The certificate, base64 DER.</summary>
        public static string Data { get { return Convert.ToBase64String(Certificate.RawData); } }

        /// <summary>Finds the certificate with its private key and reads its owner from the subject.</summary>
        public static void Load()
        {
            Certificate = Find(X509FindType.FindByThumbprint, ThumbPrint) ?? Find(X509FindType.FindBySubjectName, ThumbPrint);
            Signatory = new SignatoryInfo();
            if (Certificate == null)
                return;
            foreach (string line in Certificate.SubjectName.Decode(X500DistinguishedNameFlags.UseNewLines).Split('\n'))
            {
                int equals = line.IndexOf('=');
                if (equals < 0)
                    continue;
                string value = line.Substring(equals + 1).Trim().Trim('"');
                switch (line.Substring(0, equals).Trim().ToUpperInvariant().Replace("OID.", ""))
                {
                    case "SN": Signatory.LastName = value; break;
                    case "G": case "GN": case "GIVENNAME":
                        string[] names = value.Split(new[] { ' ' }, 2);
                        Signatory.FirstName = names[0];
                        Signatory.MiddleName = names.Length > 1 ? names[1] : null;
                        break;
                    case "T": case "TITLE": Signatory.Position = value; break;
                    case "O": Signatory.CompanyName = value; break;
                    case "E": case "EMAIL": case "EMAILADDRESS": Signatory.Email = value; break;
                    case "INN": case "1.2.643.3.131.1.1": Signatory.INN = value; break;
                    case "OGRN": case "1.2.643.100.1": Signatory.OGRN = value; break;
                    case "SNILS": case "1.2.643.100.3": Signatory.SNILS = value; break;
                }
            }
        }

        private static X509Certificate2 Find(X509FindType type, string value)
        {
            if (string.IsNullOrEmpty(value))
                return null;
            X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            try
            {
                store.Open(OpenFlags.ReadOnly);
                foreach (X509Certificate2 certificate in store.Certificates.Find(type, value, false))
                    if (certificate.HasPrivateKey)
                        return certificate;
                return null;
            }
            finally
            {
                store.Close();
            }
        }

        /// <summary>A CMS signature holding the data, by the user's certificate; null when it can't sign.</summary>
        public static byte[] MakeSignature(byte[] data)
        {
            return Sign(Certificate, data, false);
        }

        /// <summary>
        /// The same by the partner (Telbebex) certificate that registers users: the certificate of this
        /// machine's store whose subject names Telbebex.
        /// </summary>
        public static byte[] MakeSignatureTelbebex(byte[] data)
        {
            return Sign(Find(X509FindType.FindBySubjectName, "Telbebex"), data, false);
        }

        /// <summary>A detached CMS (P7S) signature of the data by the user's certificate.</summary>
        public static byte[] GenerateDetachedP7S(byte[] data)
        {
            return Sign(Certificate, data, true);
        }

        private static byte[] Sign(X509Certificate2 certificate, byte[] data, bool detached)
        {
            if (certificate == null)
                return null;
            SignedCms cms = new SignedCms(new ContentInfo(data), detached);
            cms.ComputeSignature(new CmsSigner(certificate));
            return cms.Encode();
        }
    }
}
