/*
 * Contract that builds an item code string from five string parts.
 */
namespace LordeRio.Infrastructure.Services.ItemCodeBuilder
{
    public interface IItemCodeBuilder
    {
        /// <summary>
        /// C# takes optional-argument defaults from the static type at the call site, so callers
        /// through this interface get these values whatever defaults an implementing class
        /// declares.
        /// </summary>
        string CreateItemCode(
            string countryOfOrigin = "RW",
            string productType = "2",
            string packagingUnit = "NT",
            string quantityUnity = "BA",
            string increment = "0000001");
    }
}
