/*
 * Hands out the SDK's libraries and its log text, all held as resources embedded in this assembly.
 * Each property looks up one resource under its own name through a single shared ResourceManager.
 * Each of these lookups returns a byte array, except Taxcom_SDK_Log, which is read as a string.
 */
namespace WarehouseProRussianEDIConnector.Properties
{
    using System.Resources;

    /// <summary>
    /// The libraries of the Taxcom SDK that ExtractPreRequisites writes beside the program. They are
    /// not part of this repository: each is read from the assembly's resources, where there is none.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// Built once for the type. The base name must match the embedded .resources name, or every
        /// lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly ResourceManager manager = new ResourceManager("WarehouseProRussianEDIConnector.Properties.Resources", typeof(Resources).Assembly);

        private static byte[] Get(string name)
        {
            // The cast passes a null result through as null, but it throws InvalidCastException if
            // the resource is stored as anything other than a byte array.
            return (byte[])manager.GetObject(name);
        }

        /// <summary>
        /// Each key must equal its entry in the resource file exactly; a misspelt key gives null
        /// here rather than an error.
        /// </summary>
        internal static byte[] Interop_TISystemsTTCCryptoAXLib { get { return Get("Interop_TISystemsTTCCryptoAXLib"); } }
        internal static byte[] Ionic_Zip { get { return Get("Ionic_Zip"); } }
        internal static byte[] Newtonsoft_Json { get { return Get("Newtonsoft_Json"); } }
        internal static byte[] NLog { get { return Get("NLog"); } }
        internal static byte[] Taxcom_Api_ClientShared { get { return Get("Taxcom_Api_ClientShared"); } }
        internal static byte[] Taxcom_Client_Api { get { return Get("Taxcom_Client_Api"); } }
        internal static byte[] Taxcom_Common_Utils { get { return Get("Taxcom_Common_Utils"); } }
        internal static byte[] Taxcom_MegaLog_BE { get { return Get("Taxcom_MegaLog_BE"); } }
        internal static byte[] Taxcom_Shared { get { return Get("Taxcom_Shared"); } }
        internal static byte[] Taxcom_TTC_Container { get { return Get("Taxcom_TTC_Container"); } }
        internal static byte[] Taxcom_TTC_CRM_Billing { get { return Get("Taxcom_TTC_CRM_Billing"); } }
        internal static byte[] Taxcom_TTC_Reglament_BE { get { return Get("Taxcom_TTC_Reglament_BE"); } }
        internal static byte[] Taxcom_TTC_Reglament_Crypto { get { return Get("Taxcom_TTC_Reglament_Crypto"); } }
        internal static byte[] Taxcom_Zip { get { return Get("Taxcom_Zip"); } }
        internal static byte[] TISystems_TTC_Common_BE { get { return Get("TISystems_TTC_Common_BE"); } }
        internal static byte[] TISystems_TTC_Common { get { return Get("TISystems_TTC_Common"); } }
        internal static byte[] TISystems_TTC_CRM_BE { get { return Get("TISystems_TTC_CRM_BE"); } }
        internal static byte[] TISystems_TTC_DocFlow_BE { get { return Get("TISystems_TTC_DocFlow_BE"); } }
        internal static byte[] TISystems_TTC_TrackingChanges_BE { get { return Get("TISystems_TTC_TrackingChanges_BE"); } }
        internal static byte[] TISystems_TTC_Verification_BE { get { return Get("TISystems_TTC_Verification_BE"); } }
        internal static byte[] xmldiffpatch { get { return Get("xmldiffpatch"); } }
        /// <summary>
        /// Read as text, so this resource must be stored as a string; GetString throws
        /// InvalidOperationException otherwise.
        /// </summary>
        internal static string Taxcom_SDK_Log { get { return manager.GetString("Taxcom_SDK_Log"); } }
    }
}
