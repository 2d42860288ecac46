using System.CodeDom.Compiler;
using System.Configuration;
using System.Diagnostics;

namespace EvteLio.Properties
{
	[GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
	internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
	{
		private static Settings defaultInstance;

		public Settings()
		{
		}

		public static Settings Default
		{
            get
			{
				return Settings.defaultInstance;
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCode]
		[global::System.Configuration.UserScopedSetting]
		[global::System.Configuration.DefaultSettingValue("")]
		public string ESCOXDirectory
		{
			get
			{
				return (string)this["ESCOXDirectory"];
			}
			set
			{
				this["ESCOXDirectory"] = value;
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCode]
		[global::System.Configuration.UserScopedSetting]
		[global::System.Configuration.DefaultSettingValue("True")]
		public bool gridPanelIsExpanded
		{
			get
			{
				return (bool)this["gridPanelIsExpanded"];
			}
			set
			{
				this["gridPanelIsExpanded"] = value;
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCode]
		[global::System.Configuration.DefaultSettingValue("200")]
		[global::System.Configuration.UserScopedSetting]
		public int gridAndChartSliptter_SplitterDistance
		{
			get
			{
				return (int)this["gridAndChartSliptter_SplitterDistance"];
			}
			set
			{
				this["gridAndChartSliptter_SplitterDistance"] = value;
			}
		}

		[global::System.Diagnostics.DebuggerNonUserCode]
		[global::System.Configuration.UserScopedSetting]
		[global::System.Configuration.DefaultSettingValue("")]
		public string filePrefix
		{
			get
			{
				return (string)this["filePrefix"];
			}
			set
			{
				this["filePrefix"] = value;
			}
		}

		static Settings()
		{
			Settings.defaultInstance = (Settings)global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings());
		}
	}
}
