/*
 * Declares the handler signature that receives a ProgressEvent argument.
 */
using WarehouseProEDIConnector.Enums;

namespace WarehouseProEDIConnector.Events
{
    #region Delegates

    public delegate void ProgressChangedEventHandler(ProgressEvent e);

    #endregion
}
