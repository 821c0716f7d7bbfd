namespace ImportExportCloudCart.Models.CloudCartModels
{
    /// <summary>
    /// A product record as the shop and the warehouse exchange it (Good).
    /// </summary>
    public interface IGood
    {
    }
}
