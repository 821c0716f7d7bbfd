/*
 * Describes the devices of the DeviceManager library for a settings property grid. Each kind
 * manager tries to create the library's driver object by its ProgID when it is built, and keeps
 * null if that fails. Settings groups the printer, display and scale kinds with a country.
 */
using System.ComponentModel;
using Microsoft.VisualBasic;

namespace Telbebex.DeviceManagerSettings {
	public static class CommonEnums {
		/// <summary>The countries the DeviceManager library has fiscal rules for.</summary>
		public enum TCountry { Bulgaria = 0, Russia = 1, Kenya = 2, Romania = 3, Other = 99 }
	}

	/// <summary>One kind of device of the DeviceManager library, with its driver when the library is there.</summary>
	public abstract class DeviceKindManager {
		public const string ProgId = "DeviceManager.FPMain";

		[Browsable(false)] public object Driver { get; }
		public CommonEnums.TCountry Country { get; }

		protected DeviceKindManager(CommonEnums.TCountry country) {
			Country = country;
			// Failing to create the object leaves Driver null and the manager still built.
			try {
				Driver = Interaction.CreateObject(ProgId);
			} catch (System.Exception) {
				Driver = null;
			}
		}

		/// <summary>
		/// The grid shows this text for each kind: "-" when there is no driver, otherwise the
		/// driver's runtime type name.
		/// </summary>
		public override string ToString() => Driver == null ? "-" : Driver.GetType().Name;
	}

	public class PrintersDeviceManager : DeviceKindManager {
		public PrintersDeviceManager(CommonEnums.TCountry country) : base(country) { }
	}

	public class DisplayDeviceManager : DeviceKindManager {
		public DisplayDeviceManager(CommonEnums.TCountry country) : base(country) { }
	}

	public class ScaleDeviceManager : DeviceKindManager {
		public ScaleDeviceManager(CommonEnums.TCountry country) : base(country) { }
	}

	/// <summary>The device settings shown in the settings dialog's property grid.</summary>
	public class Settings {
		public CommonEnums.TCountry Country { get; set; }
		/// <summary>
		/// The grid can expand each kind to show its Country; Driver is hidden by Browsable(false).
		/// </summary>
		[TypeConverter(typeof(ExpandableObjectConverter))] public PrintersDeviceManager Printers { get; }
		[TypeConverter(typeof(ExpandableObjectConverter))] public DisplayDeviceManager Displays { get; }
		[TypeConverter(typeof(ExpandableObjectConverter))] public ScaleDeviceManager Scales { get; }

		public Settings() { }

		public Settings(PrintersDeviceManager printers, DisplayDeviceManager displays, ScaleDeviceManager scales) {
			Printers = printers;
			Displays = displays;
			Scales = scales;
		}
	}

	public class DeviceManagerSetup {
		/// <summary>
		/// The parameterless constructor leaves Printers, Displays and Scales null and Country at
		/// Bulgaria, its 0 value.
		/// </summary>
		public Settings Settings { get; } = new Settings();
	}
}
