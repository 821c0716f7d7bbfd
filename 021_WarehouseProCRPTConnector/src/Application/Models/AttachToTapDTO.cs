/*
 * Carries one boolean result, nested under RootModel's attach_to_tap key.
 */
namespace WarehouseProCRPTConnector.Application.Models
{
    public class AttachToTapDTO
    {
        public bool result { get; set; }
    }
}
