using System.ComponentModel;

namespace ImportExportCloudCart.Models.CloudCartModels
{
    /// <summary>
    /// The status of a shop order. The Description starts the note of the imported order.
    /// </summary>
    public enum Status
    {
        [Description("Платена")]
        Paid,
        [Description("Изпълнена")]
        Completed,
        [Description("Отказана")]
        Cancelled,
        [Description("Не е изпратена")]
        NotSent,
        [Description("Възстановена")]
        Refunded,
        [Description("Изчакваща")]
        Pending,
        [Description("Изпратена")]
        Sent
    }
}
