/*
 * Pairs a USN string with an order ID, both kept as text.
 */
namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class OperationUSN
    {
        public string USN { get; set; }
        public string OrderId { get; set; }
    }
}
