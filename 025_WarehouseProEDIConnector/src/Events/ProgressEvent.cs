namespace WarehouseProEDIConnector.Events
{
    using System;

    /// <summary>
    /// Represents the progress event.
    /// </summary>
    public class ProgressEvent : EventArgs
    {
        /// <summary>
        /// Gets or sets the progress percent.
        /// </summary>
        /// <value>
        /// The progress percent.
        /// </value>
        public int Percent { get; set; }
    }
}
