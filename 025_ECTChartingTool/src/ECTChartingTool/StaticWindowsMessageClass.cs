/*
 * Supplies the numbers of named window messages. Each getter registers its name with Windows on
 * the first request and caches the result in a private static field. RegisterWindowMessage returns
 * the same number for the same string in every process of the session, so programs that register
 * these names can exchange these messages. The five byte constants name the stages of a pending
 * notify request, numbered zero to four.
 */
using System.Runtime.InteropServices;


namespace ECTChartingTool
{
	public static class StaticWindowsMessageClass
	{
		/// <summary>
		/// SetLastError lets Marshal.GetLastWin32Error report why a registration returned 0.
		/// </summary>
		[DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
		private static extern uint RegisterWindowMessage(string lpString);

		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_0_AZZERATA = 0;
		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_1_IMPOSTATA = 1;
		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_2_ESAUDIBILE = 2;
		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_3_EFFETTUATA = 3;
		public const byte RICHIESTA_PENDENTE_DI_NOTIFICA_PRESENZA_4_RESETTATA = 4;


		/// <summary>
		/// Each field starts at 0 and holds one registered message number once its getter has run.
		/// </summary>
		private static uint m_WM_ECTDN_WINDOWSTATE;
		private static uint m_WM_ECTDN_CLOSE;
		private static uint m_WM_ECTDN_LANGUAGE;
		private static uint m_WM_ECTDN_NOTIFY_REQUEST;
		private static uint m_WM_ECTDN_CEILING;
		private static uint m_WM_ECTDN_ALIGN_TOP;
		private static uint m_WM_ECTDN_ALIGN_LEFT;
		private static uint m_WM_ECTDN_ALIGN_HEIGHT;
		private static uint m_WM_ECTDN_ALIGN_WIDTH;
		public static uint WM_ECTDN_WINDOWSTATE()
		{
		  // 0 means the name is not yet registered. RegisterWindowMessage also returns 0 on
		  // failure, so a failed call is tried again on the next request instead of being cached.
		  // Registered numbers fall between 0xC000 and 0xFFFF, so they never equal 0.
		  if(m_WM_ECTDN_WINDOWSTATE == 0)
		  {
		    m_WM_ECTDN_WINDOWSTATE = RegisterWindowMessage("TELLARODN_WINDOWSTATE");		  
		  }
		  return m_WM_ECTDN_WINDOWSTATE;
		}
		public static uint WM_ECTDN_CLOSE()
		{
			if (m_WM_ECTDN_CLOSE == 0)
			{
			 m_WM_ECTDN_CLOSE = RegisterWindowMessage("TELLARODN_CLOSE");
			}
			return m_WM_ECTDN_CLOSE;
		}
		public static uint WM_ECTDN_LANGUAGE()
		{
		  if(m_WM_ECTDN_LANGUAGE == 0)
		  {
		  m_WM_ECTDN_LANGUAGE = RegisterWindowMessage("TELLARODN_LANGUAGE");
		  }
		  return m_WM_ECTDN_LANGUAGE;
		}
		public static uint WM_ECTDN_NOTIFY_REQUEST()
		{
		  if(m_WM_ECTDN_NOTIFY_REQUEST == 0)
		  {
		  m_WM_ECTDN_NOTIFY_REQUEST = RegisterWindowMessage("TELLARODN_NOTIFY_REQUEST");
		  }
		  return m_WM_ECTDN_NOTIFY_REQUEST;
		}
		public static uint WM_ECTDN_CEILING()
		{
			if (m_WM_ECTDN_CEILING == 0)
			{
				m_WM_ECTDN_CEILING = RegisterWindowMessage("TELLARODN_CEILING");
			}
			return m_WM_ECTDN_CEILING;
		}
		public static uint WM_ECTDN_ALIGN_TOP()
		{
			if (m_WM_ECTDN_ALIGN_TOP == 0)
			{
				m_WM_ECTDN_ALIGN_TOP = RegisterWindowMessage("TELLARODN_ALIGN_TOP");
			}
			return m_WM_ECTDN_ALIGN_TOP;
		}
		public static uint WM_ECTDN_ALIGN_LEFT()
		{
			if (m_WM_ECTDN_ALIGN_LEFT == 0)
			{
				m_WM_ECTDN_ALIGN_LEFT = RegisterWindowMessage("TELLARODN_ALIGN_LEFT");
			}
			return m_WM_ECTDN_ALIGN_LEFT;
		}
		public static uint WM_ECTDN_ALIGN_HEIGHT()
		{
			if (m_WM_ECTDN_ALIGN_HEIGHT == 0)
			{
				m_WM_ECTDN_ALIGN_HEIGHT = RegisterWindowMessage("TELLARODN_ALIGN_HEIGHT");
			}
			return m_WM_ECTDN_ALIGN_HEIGHT;
		}
		public static uint WM_ECTDN_ALIGN_WIDTH()
		{
			if (m_WM_ECTDN_ALIGN_WIDTH == 0)
			{
				m_WM_ECTDN_ALIGN_WIDTH = RegisterWindowMessage("TELLARODN_ALIGN_WIDTH");
			}
			return m_WM_ECTDN_ALIGN_WIDTH;
		}
	}
}
