/*
 * Declares SelectStockItemsDto, a class with no members.
 */
namespace LordeRio.Models.Dto
{
    public class SelectStockItemsDto
    {
    }
}
