/*
 * Keeps process-wide static state and starts the application's language setup. The static fields
 * mostly pair a boolean flag with an int value (language, window state, ceiling, top, left,
 * height, width), alongside a quit flag, an int notify flag and a screen multiplier, and the
 * static constructor gives them starting values before first use. Creating an instance reads the
 * assembly title and passes it, then a language choice and a dictionary name, to
 * LanguageAndUIStaticClass.
 */
using System.Reflection;
using System.Security.Principal;
using System.Security.Cryptography;
using System.Windows.Forms;
using ElneTix;
using TorriRix;
using Microsoft.Win32;
using Microsoft.VisualBasic;

namespace ECTChartingTool
{
	public class ProjectLibrary
	{
		public static bool extern_pending_massimizzami;
		public static float screenBasedMultiplier;
		public static int extern_pending_notify_flag;
		public static bool extern_pending_lang;
		public static int extern_pending_lang_val;
		public static bool extern_pending_windowstate_received;
		public static int extern_pending_windowstate_val;
		public static bool extern_pending_quit;
		public static bool extern_pending_Ceiling_received;
		public static int extern_Pending_Ceiling_value;
		public static bool extern_Pending_Top_alignment;
		public static int extern_Pending_Top_value;
		public static bool extern_Pending_Left_alignment;
		public static int extern_Pending_Left_value;
		public static bool extern_Pending_Height_alignment;
		public static int extern_Pending_Height_value;
		public static bool extern_Pending_Width_alignment;
		public static int extern_Pending_Width_value;
		public ProjectLibrary()
		{
			LanguageAndUIStaticClass.AppTitle = GetAppTitle();
			LanguageAndUIStaticClass.IndividuaLingua(-1);
			// inizializziamo subito il dizionario per i messaggi dell'applicazione e le voci di menu';
			LanguageAndUIStaticClass.InizializzaDizionario("ECTChartingTool");
		}
		public string GetAppTitle()
		{
			string AppTitle = "";
			System.Reflection.Assembly anAssembly = this.GetType().Assembly;
			object[] attrs = anAssembly.GetCustomAttributes(typeof(System.Reflection.AssemblyTitleAttribute), false);
			// The title is used only when exactly one title attribute is found; otherwise the
			// empty string is returned. Passing false reads attributes on the assembly itself
			// only.
			if (attrs.Length == 1)
			{ AppTitle = ((System.Reflection.AssemblyTitleAttribute)attrs[0]).Title; }
			return (AppTitle);
		}

		static ProjectLibrary()
		{
			// Maximize starts as pending (true), while every other request flag starts false. The
			// int values not set here keep their default of 0.
			extern_pending_massimizzami = true;
			screenBasedMultiplier = 1f;
			extern_pending_notify_flag = 0;
			extern_pending_lang = false;
			extern_pending_lang_val = 0;
			extern_pending_windowstate_received = false;
			extern_pending_windowstate_val = 0;
			extern_pending_quit = false;
			extern_pending_Ceiling_received = false;
			extern_Pending_Top_alignment = false;
			extern_Pending_Left_alignment = false;
			extern_Pending_Height_alignment = false;
			extern_Pending_Width_alignment = false;
		}
	}
}
