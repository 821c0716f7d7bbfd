using System;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace WarehouseProCRPTConnector.Helpers
{
    /// <summary>The signer's certificate, found by its thumbprint in the user's personal store, and its signatures.</summary>
    internal static class X509
    {
        internal static string ThumbPrint { get; set; }
        internal static X509Certificate2 Certificate { get; private set; }
        internal static bool Loaded { get { return Certificate != null; } }

        /// <summary>Finds the certificate with its private key; Loaded tells whether it was found.</summary>
        internal static void Load()
        {
            Certificate = null;
            X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            try
            {
                store.Open(OpenFlags.ReadOnly);
                foreach (X509Certificate2 certificate in store.Certificates.Find(X509FindType.FindByThumbprint, ThumbPrint, false))
                {
                    if (certificate.HasPrivateKey)
                        Certificate = certificate;
                }
            }
            catch (Exception)
            {
                Certificate = null;
            }
            finally
            {
                store.Close();
            }
        }

        /// <summary>A detached PKCS#7 (CMS) signature of the data.</summary>
        internal static byte[] MakeSignature(byte[] data)
        {
            SignedCms cms = new SignedCms(new ContentInfo(data), true);
            cms.ComputeSignature(new CmsSigner(Certificate));
            return cms.Encode();
        }
    }
}
