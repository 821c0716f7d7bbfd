namespace TelbebexUtilityCenter.PropertyGridExt
{
    /// <summary>
    /// How the settings grid shows one setting of a server: its place, its category, whether it is
    /// shown and whether it can be edited. An entry here overrides the setting's _X flag.
    /// </summary>
    public class PropertyAttributes
    {
        public string PropertyName { get; }
        public int Order { get; set; }
        public bool IsBrowsable { get; set; } = true;
        public bool IsReadOnly { get; set; }
        public string Category { get; set; }

        public PropertyAttributes(string propertyName)
        {
            PropertyName = propertyName;
        }
    }
}
