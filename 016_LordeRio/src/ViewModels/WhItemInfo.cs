/*
 * Holds an item's Id, Title, Status and an IsCodeEmpty flag.
 */
namespace LordeRio.ViewModels
{
    public class WhItemInfo
    {
        public string Status { get; set; }

        public string Title { get; set; }

        public int Id { get; set; }

        public bool IsCodeEmpty { get; set; }
    }
}
