namespace ImportExportCloudCart.Models.CloudCartModels
{
    /// <summary>
    /// The status of the shop's reply Message; only Error is a failure.
    /// </summary>
    public enum MessageStatus
    {
        Success,
        Error
    }
}
