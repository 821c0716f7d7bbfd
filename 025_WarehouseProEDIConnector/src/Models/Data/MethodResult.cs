namespace WarehouseProEDIConnector.Models.Data
{
    /// <summary>
    /// The outcome of a client call: Success, the call's Result, the Error text and the ID of the
    /// document it made or read.
    /// </summary>
    public class MethodResult
    {
        public bool Success { get; set; }
        public object Result { get; set; }
        public string Error { get; set; }
        public string DocumentID { get; set; }
    }
}
