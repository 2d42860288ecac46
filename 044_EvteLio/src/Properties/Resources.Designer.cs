using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace EvteLio.Properties;

[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
[DebuggerNonUserCode]
internal class Resources
{
	private static ResourceManager resourceMan;

	private static CultureInfo resourceCulture;

	[EditorBrowsable(EditorBrowsableState.Advanced)]
	internal static ResourceManager ResourceManager
	{
		get
		{
			if (resourceMan == null)
			{
				resourceMan = new ResourceManager("EvteLio.Properties.Resources", typeof(Resources).Assembly);
			}
			return resourceMan;
		}
	}

	[EditorBrowsable(EditorBrowsableState.Advanced)]
	internal static CultureInfo Culture
	{
		get
		{
			return resourceCulture;
		}
		set
		{
			resourceCulture = value;
		}
	}

	internal static Bitmap gear_16 => (Bitmap)ResourceManager.GetObject("gear_16", resourceCulture);

	internal static Bitmap gear_22 => (Bitmap)ResourceManager.GetObject("gear_22", resourceCulture);

	internal static Bitmap info => (Bitmap)ResourceManager.GetObject("info", resourceCulture);

	internal static string Oscilloscope => ResourceManager.GetString("Oscilloscope", resourceCulture);

	internal static Bitmap RedoDark => (Bitmap)ResourceManager.GetObject("RedoDark", resourceCulture);

	internal static Bitmap reload => (Bitmap)ResourceManager.GetObject("reload", resourceCulture);

	internal Resources()
	{
	}
}
