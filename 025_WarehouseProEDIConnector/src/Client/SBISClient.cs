using System;

namespace WarehouseProEDIConnector.Client
{
    public enum ResultCode
    {
        OK,
        Error
    }

    /// <summary>
    /// The SBIS operator's client that the unused SBIS path of the server names. Its API is not
    /// in this repository, so each call throws.
    /// </summary>
    public class SBISClient
    {
        public string LastError { get; private set; }
        public ResultCode LogIn() { throw new NotImplementedException(); }
        public void LogOut() { throw new NotImplementedException(); }
        public void GetListAllEmployee() { throw new NotImplementedException(); }
        public bool CreateNewDocument() { throw new NotImplementedException(); }
        public string GetAllDocumentsByDirectionList() { throw new NotImplementedException(); }
        public string GetDocumentIDFromResponse(string response) { throw new NotImplementedException(); }
        public bool PrepareAction(string UUID) { throw new NotImplementedException(); }
        public bool ExecuteAction(string UUID) { throw new NotImplementedException(); }
    }
}
