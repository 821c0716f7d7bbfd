using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Telbebex.Controls {
	/// <summary>
	/// Skins: files "&lt;name&gt;.skin" in the Skins folder beside the program, lines "Key=Value"
	/// (DisplayName, BackColor, ForeColor; colours as HTML colours).
	/// </summary>
	public static class SkinManager {
		private static Dictionary<string, string> current;

		/// <summary>When off, forms keep their own colours.</summary>
		public static bool ApplySkin { get; set; } = true;
		public static string SkinsFolder { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins");

		private static IEnumerable<string> SkinFiles =>
			Directory.Exists(SkinsFolder) ? Directory.GetFiles(SkinsFolder, "*.skin").OrderBy(f => f) : Enumerable.Empty<string>();

		private static Dictionary<string, string> Read(string file) =>
			File.ReadAllLines(file).Select(l => l.Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
				.ToDictionary(p => p[0].Trim(), p => p[1].Trim(), StringComparer.OrdinalIgnoreCase);

		private static string DisplayName(string file) =>
			Read(file).TryGetValue("DisplayName", out var name) ? name : Path.GetFileNameWithoutExtension(file);

		public static string[] SkinNames => SkinFiles.Select(DisplayName).ToArray();

		/// <summary>The display name of a skin's config name; "" when there is no such skin.</summary>
		public static string GetSkinDisplayName(string configName) {
			string file = SkinFiles.FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), configName, StringComparison.OrdinalIgnoreCase));
			return file == null ? string.Empty : DisplayName(file);
		}

		/// <summary>The config name of a skin's display name; "standard" when there is no such skin.</summary>
		public static string GetSkinConfigName(string displayName) {
			string file = SkinFiles.FirstOrDefault(f => DisplayName(f) == displayName);
			return file == null ? "standard" : Path.GetFileNameWithoutExtension(file);
		}

		public static void LoadSkin(string configName) {
			string file = Path.Combine(SkinsFolder, configName + ".skin");
			current = File.Exists(file) ? Read(file) : null;
			foreach (Form form in Application.OpenForms) Apply(form);
		}

		public static void Apply(Control control) {
			if (!ApplySkin || current == null) return;
			if (current.TryGetValue("BackColor", out var back)) control.BackColor = ColorTranslator.FromHtml(back);
			if (current.TryGetValue("ForeColor", out var fore)) control.ForeColor = ColorTranslator.FromHtml(fore);
		}
	}
}
