/*
 * Pairs a success flag and status code with an untyped result and an error text.
 */
namespace WarehouseProCRPTConnector.Application.Models
{
    public class MethodResult
    {
        public bool Success { get; set; }
        public object Result { get; set; }
        public string Error { get; set; }
        public int StatusCode { get; set; }
    }
}
