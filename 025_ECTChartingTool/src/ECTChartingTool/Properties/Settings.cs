/*
 * Defines two per-user settings, each a column-order string whose default is the empty string. The
 * static constructor wraps a single instance with SettingsBase.Synchronized, and Default returns
 * that instance, so every caller reads and writes the same values.
 */
using System.Configuration;
using System.Windows.Forms;

namespace ECTChartingTool.Properties
{
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
	internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
	{
		private static Settings defaultInstance;
		public static Settings Default
		{
			get
			{
				return defaultInstance;
			}
		}
		[global::System.Configuration.UserScopedSettingAttribute()]
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
		[global::System.Configuration.DefaultSettingValueAttribute("")]
		public string SeriesColumnOrder
		{
			get
			{
				// The indexer finds the value by key, so the key string must match the property
				// name exactly.
				return ((string)(this["SeriesColumnOrder"]));
			}
			set
			{
				this["SeriesColumnOrder"] = value;
			}
		}
		[global::System.Configuration.UserScopedSettingAttribute()]
		[global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
		[global::System.Configuration.DefaultSettingValueAttribute("")]
		public string SeriesManagerColumnOrder
		{
			get
			{
				return ((string)(this["SeriesManagerColumnOrder"]));
			}
			set
			{
				this["SeriesManagerColumnOrder"] = value;
			}
		}
		static Settings()
		{
			defaultInstance = ((Settings)(global::System.Configuration.SettingsBase.Synchronized(new Settings())));
		}
		public Settings()
		{
		}
	}
}
