/*
 * Presents a DeviceServer to a property grid as a filtered, translated set of its settings.
 * GetProperties asks TypeDescriptor for the server's properties. It keeps those that an
 * AttributesList entry allows or, when there is no entry, those whose underscore flag field on
 * DeviceServer is set, and wraps each kept one in a SettingDescriptor ordered by entry Order and
 * then by name. Every SettingDescriptor reads and writes the wrapped server, whatever component
 * the grid passes. Each request for DriverID's converter or an OptionList setting's editor builds
 * a new DriverConverter or OptionListEditor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace TelbebexUtilityCenter.PropertyGridExt
{
    /// <summary>
    /// What the settings grid shows of a server: the settings whose _X flag is set or whose
    /// AttributesList entry is browsable, captioned from the server's translations, in the order
    /// and category of that entry. OptionList settings are chosen from GlobalData.ListViewOption….
    /// </summary>
    public class ServerSettingsView : CustomTypeDescriptor
    {
        private readonly DeviceServer server;

        /// <summary>
        /// Starts from the server's own descriptor, so members not overridden here, such as
        /// attributes and class name, still describe the server.
        /// </summary>
        public ServerSettingsView(DeviceServer server) : base(TypeDescriptor.GetProvider(server).GetTypeDescriptor(server))
        {
            this.server = server;
        }

        public override PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            var shown = new List<SettingDescriptor>();
            foreach (PropertyDescriptor property in TypeDescriptor.GetProperties(server, attributes))
            {
                // When several entries name the same property, the last one added decides.
                PropertyAttributes entry = server.AttributesList.LastOrDefault(a => a.PropertyName == property.Name);
                // The flag of a list of group IDs is named without "ID": _PartnersGroupsList shows
                // PartnersGroupsIDList, and _GoodsGroupList GoodsGroupsIDList (a server that reads
                // GoodsGroupList shows it through its AttributesList).
                string flagName = property.Name == "GoodsGroupsIDList" ? "GoodsGroupList" : property.Name == "GoodsGroupList" ? "" : property.Name;
                // Tries "_" plus the name first, then with "IDList" turned into "List": for
                // PartnersGroupsIDList it tries _PartnersGroupsIDList, then _PartnersGroupsList.
                FieldInfo flag = typeof(DeviceServer).GetField("_" + flagName) ?? typeof(DeviceServer).GetField("_" + flagName.Replace("IDList", "List"));
                // An entry decides alone and can hide a property whose flag is set. Without an
                // entry, a missing flag hides the property, and a flag that is found is cast to
                // bool.
                if (entry != null ? entry.IsBrowsable : flag != null && (bool)flag.GetValue(server))
                    shown.Add(new SettingDescriptor(property, server, entry));
            }
            // Settings without an entry count as Order 0, so they sort by name among other Order 0
            // settings and come before any positive Order.
            return new PropertyDescriptorCollection(shown.OrderBy(s => s.Order).ThenBy(s => s.Name).ToArray<PropertyDescriptor>());
        }

        public override PropertyDescriptorCollection GetProperties()
        {
            // A null attribute filter makes TypeDescriptor return every property.
            return GetProperties(null);
        }

        public override object GetPropertyOwner(PropertyDescriptor pd)
        {
            // Edits made through this view land on the server itself.
            return server;
        }

        private class SettingDescriptor : PropertyDescriptor
        {
            private readonly PropertyDescriptor inner;
            private readonly DeviceServer server;
            private readonly PropertyAttributes entry;

            /// <summary>
            /// base(inner) takes the wrapped property's name and attributes, so Name here is the
            /// server property's name.
            /// </summary>
            public SettingDescriptor(PropertyDescriptor inner, DeviceServer server, PropertyAttributes entry) : base(inner)
            {
                this.inner = inner;
                this.server = server;
                this.entry = entry;
            }

            public int Order => entry?.Order ?? 0;

            public override string DisplayName
            {
                get
                {
                    string text;
                    // Looks first in the translations keyed by the server's ToString(), then in
                    // the general dictionary.
                    return GlobalData.GlobalTranslateManager[server.ToString()].TryLocalize(Name, out text) ? text : GlobalData.TranslateManager.Localize(Name);
                }
            }

            /// <summary>
            /// Without an entry, or with an entry whose Category is null, the setting falls under
            /// the localized "General".
            /// </summary>
            public override string Category => entry?.Category ?? GlobalData.TranslateManager.Localize("General");
            /// <summary>
            /// An entry can only make a setting read-only; it can't make a read-only property
            /// editable.
            /// </summary>
            public override bool IsReadOnly => inner.IsReadOnly || (entry?.IsReadOnly ?? false);
            public override Type ComponentType => inner.ComponentType;
            public override Type PropertyType => inner.PropertyType;
            public override bool CanResetValue(object component) => false;
            public override void ResetValue(object component) { }
            public override bool ShouldSerializeValue(object component) => false;
            /// <summary>
            /// The component argument is ignored: values always come from and go to the server.
            /// </summary>
            public override object GetValue(object component) => inner.GetValue(server);
            public override void SetValue(object component, object value) => inner.SetValue(server, value);

            /// <summary>
            /// Without a DriversList, DriverID keeps the property's own converter and shows as a
            /// plain number.
            /// </summary>
            public override TypeConverter Converter => Name == "DriverID" && server.DriversList != null ? new DriverConverter(server.DriversList) : base.Converter;

            public override object GetEditor(Type editorBaseType)
            {
                // The list comes from the static GlobalData property named by swapping the prefix:
                // OptionListX reads ListViewOptionX.
                if (editorBaseType == typeof(UITypeEditor) && Name.StartsWith("OptionList"))
                    return new OptionListEditor((ListView)typeof(GlobalData).GetProperty(Name.Replace("OptionList", "ListViewOption")).GetValue(null));
                return base.GetEditor(editorBaseType);
            }
        }

        /// <summary>DriverID chosen among the server's DriversList: the drivers' names shown, their IDs saved.</summary>
        private class DriverConverter : Int32Converter
        {
            private readonly Dictionary<int, string> drivers;

            public DriverConverter(Dictionary<int, string> drivers)
            {
                this.drivers = drivers;
            }

            public override bool GetStandardValuesSupported(ITypeDescriptorContext context) => true;
            public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) => true;
            /// <summary>
            /// Standard values are the driver IDs, and ConvertTo shows them as names. Exclusive
            /// means only these can be picked.
            /// </summary>
            public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) => new StandardValuesCollection(drivers.Keys.ToArray());

            public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) =>
                destinationType == typeof(string) && value is int id && drivers.TryGetValue(id, out string name) ? name : base.ConvertTo(context, culture, value, destinationType);

            public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) =>
                value is string name && drivers.ContainsValue(name) ? drivers.First(d => d.Value == name).Key : base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        /// Picks an OptionList value from its list: the chosen item texts, each followed by ';'.
        /// A list with check boxes takes several, another one item.
        /// </summary>
        private class OptionListEditor : UITypeEditor
        {
            private readonly ListView choices;

            public OptionListEditor(ListView choices)
            {
                this.choices = choices;
            }

            public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
            {
                // A null list gives no drop-down, so EditValue is never reached with it.
                return choices == null ? UITypeEditorEditStyle.None : UITypeEditorEditStyle.DropDown;
            }

            public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
            {
                var service = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                // The value is a run of texts, each ended by ';'. Null is read as empty.
                string current = value as string ?? "";
                string[] texts = choices.Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
                if (choices.CheckBoxes)
                {
                    var box = new CheckedListBox { CheckOnClick = true, Height = choices.Height };
                    foreach (string text in texts)
                        box.Items.Add(text, current.Contains(text + ";"));
                    // Blocks until the drop-down closes.
                    service.DropDownControl(box);
                    // The result follows the list's order, not the order of the old value.
                    return string.Concat(box.CheckedItems.Cast<string>().Select(t => t + ";"));
                }
                var list = new ListBox { Height = choices.Height };
                list.Items.AddRange(texts);
                // Only the first item found in the current value is preselected.
                list.SelectedItem = texts.FirstOrDefault(t => current.Contains(t + ";"));
                // A single click closes the list. The checked list has no such handler, so it
                // stays open for several picks.
                list.Click += (s, e) => service.CloseDropDown();
                service.DropDownControl(list);
                // Dismissing with no selection keeps the old value. A preselected item comes back
                // alone, dropping any other texts the old value held.
                return list.SelectedItem == null ? current : list.SelectedItem + ";";
            }
        }
    }
}
