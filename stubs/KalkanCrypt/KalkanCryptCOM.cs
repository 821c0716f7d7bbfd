// Stand-in for the KalkanCrypt COM signer of the national certification centre
// (KalkanCryptCOMLib.KalkanCryptCOM), which exists only as a Windows COM server. It does the same
// job with .NET's own cryptography: it loads a PKCS#12 key store (.p12/.pfx) with its PIN and
// signs data as a CMS (PKCS#7) signature, returned as base64 text. The tax service would not
// accept these signatures; they serve runs and tests on this machine.
using System;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace KalkanCryptCOMLib
{
    public class KalkanCryptCOM
    {
        private X509Certificate2 certificate;

        /// <summary>Prepares the signer; the key store must be loaded next.</summary>
        public void Init()
        {
            certificate = null;
        }

        /// <summary>Loads the key store at path with its PIN (storage 1 = a PKCS#12 file).</summary>
        public void LoadKeyStore(int storage, string password, string container, string alias)
        {
            certificate = new X509Certificate2(container, password, X509KeyStorageFlags.Exportable);
        }

        /// <summary>Signs data (UTF-8 text) with the loaded key: a CMS signature holding the data, as base64.</summary>
        public void SignData(string alias, int flags, string inData, ref string outSign)
        {
            if (certificate == null)
                throw new InvalidOperationException("The key store is not loaded");
            var cms = new SignedCms(new ContentInfo(Encoding.UTF8.GetBytes(inData ?? "")), false);
            cms.ComputeSignature(new CmsSigner(certificate));
            outSign = Convert.ToBase64String(cms.Encode());
        }
    }
}
