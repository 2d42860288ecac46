/*
 * Supplies the numeric IDs of a set of named window messages that programs can exchange. Each
 * accessor registers its name with RegisterWindowMessage on first use and caches the ID in a
 * private field, so later calls return the stored value without calling Windows again. The five
 * byte constants, 0 to 4, are plain public values that nothing in this class reads.
 */
using System.Runtime.InteropServices;

namespace EvteLio;

public static class StaticWindowsMessageClass
{
	public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_0_AZZERATA = 0;

	public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA = 1;

	public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE = 2;

	public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_3_EFFETTUATA = 3;

	public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_4_RESETTATA = 4;

	/// <summary>
	/// Zero means "not yet registered". Windows never returns zero for a successful registration,
	/// so a failed registration is simply tried again on the next call.
	/// </summary>
	private static uint windowStateMessage = 0u;

	private static uint closeMessage = 0u;

	private static uint languageMessage = 0u;

	private static uint notifyRequestMessage = 0u;

	private static uint ceilingMessage = 0u;

	private static uint alignTopMessage = 0u;

	private static uint alignLeftMessage = 0u;

	private static uint alignHeightMessage = 0u;

	private static uint alignWidthMessage = 0u;

	private static uint reloadDeviceMessage = 0u;

	/// <summary>
	/// Windows gives the same message ID to every process that registers the same string during a
	/// session, which lets separate programs agree on these IDs.
	/// </summary>
	[DllImport("user32.dll", EntryPoint = "RegisterWindowMessage", CharSet = CharSet.Auto, SetLastError = true)]
	private static extern uint RegisterWindowMessage(string lpString);

	/// <summary>
	/// The same lazy pattern runs in every accessor below: the first call registers and stores the
	/// ID, and later calls return the stored value.
	/// </summary>
	public static uint WM_ECTDN_WINDOWSTATE()
	{
		if (windowStateMessage == 0)
		{
			windowStateMessage = RegisterWindowMessage("TELLARODN_WINDOWSTATE");
		}
		return windowStateMessage;
	}

	public static uint WM_ECTDN_CLOSE()
	{
		if (closeMessage == 0)
		{
			closeMessage = RegisterWindowMessage("TELLARODN_CLOSE");
		}
		return closeMessage;
	}

	public static uint WM_ECTDN_LANGUAGE()
	{
		if (languageMessage == 0)
		{
			languageMessage = RegisterWindowMessage("TELLARODN_LANGUAGE");
		}
		return languageMessage;
	}

	public static uint WM_ECTDN_NOTIFY_REQUEST()
	{
		if (notifyRequestMessage == 0)
		{
			notifyRequestMessage = RegisterWindowMessage("TELLARODN_NOTIFY_REQUEST");
		}
		return notifyRequestMessage;
	}

	public static uint WM_ECTDN_CEILING()
	{
		if (ceilingMessage == 0)
		{
			ceilingMessage = RegisterWindowMessage("TELLARODN_CEILING");
		}
		return ceilingMessage;
	}

	public static uint WM_ECTDN_ALIGN_TOP()
	{
		if (alignTopMessage == 0)
		{
			alignTopMessage = RegisterWindowMessage("TELLARODN_ALIGN_TOP");
		}
		return alignTopMessage;
	}

	public static uint WM_ECTDN_ALIGN_LEFT()
	{
		if (alignLeftMessage == 0)
		{
			alignLeftMessage = RegisterWindowMessage("TELLARODN_ALIGN_LEFT");
		}
		return alignLeftMessage;
	}

	public static uint WM_ECTDN_ALIGN_HEIGHT()
	{
		if (alignHeightMessage == 0)
		{
			alignHeightMessage = RegisterWindowMessage("TELLARODN_ALIGN_HEIGHT");
		}
		return alignHeightMessage;
	}

	public static uint WM_ECTDN_ALIGN_WIDTH()
	{
		if (alignWidthMessage == 0)
		{
			alignWidthMessage = RegisterWindowMessage("TELLARODN_ALIGN_WIDTH");
		}
		return alignWidthMessage;
	}

	public static uint WM_ECTDN_RELOAD_DEVICE()
	{
		if (reloadDeviceMessage == 0)
		{
			reloadDeviceMessage = RegisterWindowMessage("TELLARODN_RELOAD_DEVICE");
		}
		return reloadDeviceMessage;
	}
}
