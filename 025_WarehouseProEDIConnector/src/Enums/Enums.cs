/*
 * Defines login outcomes, including a canceled certificate choice, and four nomenclature
 * categories.
 */
namespace WarehouseProEDIConnector.Enums
{
    public enum LoginState
    {
        Success,
        Failed,
        CertificateSelectionCanceled,
    }

    public enum Nomenclatures
    {
        Goods,
        Partners,
        Locations,
        Users
    }
}
