/*
 * Holds a partner's Id, Name and Bulstat as settable properties.
 */
namespace LordeRio.ViewModels
{
    public class WhPartnerInfo
    {
        public int Id { get; set; }

        public string Name { get; set; }

        public string Bulstat { get; set; }
    }
}
