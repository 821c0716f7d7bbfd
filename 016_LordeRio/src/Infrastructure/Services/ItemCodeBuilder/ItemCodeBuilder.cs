namespace LordeRio.Infrastructure.Services.ItemCodeBuilder
{
    /// <summary>
    /// An item code is its parts one after another: country of origin, product type, packaging
    /// unit, quantity unit and a seven-digit number, e.g. "RW2NTBA0000001".
    /// </summary>
    public class ItemCodeBuilder : IItemCodeBuilder
    {
        public string CreateItemCode(string countryOfOrigin = "RW", string productType = "2", string packagingUnit = "NT",
            string quantityUnity = "BA", string increment = "0000001")
        {
            return countryOfOrigin + productType + packagingUnit + quantityUnity + increment;
        }
    }
}
