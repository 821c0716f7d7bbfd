namespace WarehouseProCRPTConnector.Application.Models
{
    /// <summary>The routes of the local API.</summary>
    internal enum APIEndpoint
    {
        Unknown,
        Base,
        CheckCode,
        AttachToTap
    }

    /// <summary>The codes of the local API's error answers (error.code).</summary>
    internal enum ErrorCodes
    {
        UnknownError = 1,
        InvalidEndpoint,
        InternalError,
        InvalidParameter,
        CRPTError,
        ReadOnly
    }
}
