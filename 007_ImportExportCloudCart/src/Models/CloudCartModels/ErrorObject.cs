/*
 * Holds an error reply: a result string and an error message.
 */
namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class ErrorObject
    {
        public string result { get; set; }
        public string errorMsg { get; set; }
    }
}
