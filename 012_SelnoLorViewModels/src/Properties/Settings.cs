namespace SelnoLor.Properties
{
    /// <summary>
    /// The Ozon seller account the manager works with: the Seller API's address, the account's
    /// Client-Id and its Api-Key. The server sets them from its settings when it starts.
    /// </summary>
    public static class Settings
    {
        public static string OzonApiUrl = "https://api-seller.ozon.ru";
        public static string ClientId = "";
        public static string ApiKey = "";
    }
}
