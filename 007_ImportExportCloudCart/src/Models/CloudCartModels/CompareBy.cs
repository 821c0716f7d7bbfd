namespace ImportExportCloudCart.Models.CloudCartModels
{
    /// <summary>
    /// The key that matches the shop's products with the goods: Barcode compares BarCode1, SKU
    /// compares BarCode2.
    /// </summary>
    public enum CompareBy
    {
        Barcode,
        SKU
    }
}
