using System;

namespace InvoiceKazakhstan.Facades
{
    /// <summary>
    /// The addresses of the IS ESF services and the limits of their bindings. The services live
    /// under one host; the server's HTTPAddress setting (e.g. https://127.0.0.1:8443) replaces the
    /// default host, so the module can be pointed at another installation or a local stand-in.
    /// </summary>
    internal static class ConfigManagerFacade
    {
        private const string DefaultHost = "https://test3.esf.kgd.gov.kz:8443";

        private static string Host
        {
            get
            {
                string address = SessionDataManagerFacade.server?.HTTPAddress;
                return string.IsNullOrWhiteSpace(address) ? DefaultHost : address.Trim().TrimEnd('/');
            }
        }

        private static string EsfService(string name) { return Host + "/esf-web/ws/api1/" + name; }
        private static string VstoreService(string name) { return Host + "/esf-web/vstore-ws/api1/" + name; }

        internal static string getSessionService_EndpointAddress() { return EsfService("SessionService"); }
        internal static string getInvoiceService_EndpointAddress() { return EsfService("InvoiceService"); }
        internal static string getUploadService_EndpointAddress() { return EsfService("UploadInvoiceService"); }
        internal static string getSntWebService_EndpointAddress() { return EsfService("SntService"); }
        internal static string getUFormWebService_EndpointAddress() { return VstoreService("UFormService"); }
        internal static string getTaxpayerStoreWebService_EndpointAddress() { return VstoreService("TaxpayerStoreService"); }
        internal static string getVstoreBalanceWebService_EndpointAddress() { return VstoreService("VstoreBalanceService"); }
        internal static string getVstoreXsdService_EndpointAddress() { return VstoreService("VstoreXsdService?wsdl"); }

        // The documents and lists the services return can be large.
        internal static long getInvoiceService_MaxReceivedMessageSize() { return int.MaxValue; }
        internal static int getInvoiceService_MaxBufferSize() { return int.MaxValue; }
        internal static long getInvoiceService_MaxBufferPoolSize() { return 524288; }
        internal static bool getInvoiceService_AllowCookies() { return false; }
        internal static int getInvoiceService_readerQuotasMaxArrayLength() { return int.MaxValue; }
        internal static int getInvoiceService_readerQuotasMaxStringContentLength() { return int.MaxValue; }
        internal static int getInvoiceService_readerQuotasMaxDepth() { return 64; }
    }
}
