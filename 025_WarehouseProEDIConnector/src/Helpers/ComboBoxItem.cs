namespace WarehouseProEDIConnector.Helpers
{
    /// <summary>
    /// Represents help class for combobox items.
    /// </summary>
    internal class ComboBoxItem
    {
        /// <summary>
        /// Gets or sets the display text.
        /// </summary>
        /// <value>
        /// The display text.
        /// </value>
        public string Text { get; set; }

        /// <summary>
        /// Gets or sets the value variant.
        /// </summary>
        /// <value>
        /// The value variant.
        /// </value>
        public object Var { get; set; }

        /// <summary>
        /// Gets or sets the text value.
        /// </summary>
        /// <value>
        /// The text value.
        /// </value>
        public string Value { get; set; }

        /// <summary>
        /// Returns a <see cref="string"/> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="string"/> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // Combo boxes show an item by calling ToString, so the list displays Text; a null Text
            // shows as an empty entry.
            return this.Text;
        }
    }
}
