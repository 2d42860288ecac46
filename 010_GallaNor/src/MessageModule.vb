' Wraps user32 SendMessage calls and builds a fixed-size debug packet that SendDebugMessage
' delivers to another window through WM_COPYDATA. PassaggioDatiDebug lays out 1024 bytes of text
' followed by a sender id and a tick count, 1032 bytes in all. SendDebugMessage fills that
' structure and copies its bytes into unmanaged memory. It then points a COPYDATASTRUCT at that
' memory, sends it, and frees the memory once the synchronous send returns. SendDebugMultiMessage
' joins its arguments into one string and goes through the same path.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports LandaVik.StringModule

Public Module MessageModule

   Public Const HWND_BROADCAST As Int32 = &HFFFF&
   Public Const WM_COPYDATA As Int32 = &H4A

   ''' <summary>
   ''' SendMessageTimeout returns zero when the call fails or times out, and the caller gets that
   ''' return value rather than the reply.
   ''' </summary>
   Private Declare Function SendMessageTimeOut Lib "user32" Alias "SendMessageTimeoutA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Integer, ByVal lParam As Integer, ByVal fuFlags As SendMessageTimeoutFlags, ByVal uTimeout As Integer, ByRef lpdwResult As IntPtr) As Int32
   Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Integer, ByVal lParam As Integer) As Int32
   ''' <summary>
   ''' Declare Auto with this alias lets the runtime bind the ANSI or Unicode entry point, and
   ''' passing lParam ByRef hands the receiver a pointer to the COPYDATASTRUCT.
   ''' </summary>
   Private Declare Auto Function SendMessageCopy Lib "user32" Alias "SendMessage" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As COPYDATASTRUCT) As Int32

   Public Function SuperSendMessageTimeOut(ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32, ByVal msTimeOut As Int32) As Int32

      Dim result2 As Int32 = 0
      Dim pResult As IntPtr = IntPtr.Zero
      Dim sw As New Stopwatch

      sw.Start()
      ' SMTO_ABORTIFHUNG makes the call return at once if the target thread is hung instead of
      ' waiting out the timeout; the reply written into pResult is not passed back.
      result2 = SendMessageTimeOut(hwnd, wMsg, wParam, lParam, SendMessageTimeoutFlags.SMTO_ABORTIFHUNG, msTimeOut, pResult)
      sw.Stop()
      Return result2

   End Function
   Public Function SuperSendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
      Return SendMessage(hwnd, wMsg, wParam, lParam)
   End Function

   Public Function SuperSendMessageCopy(ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As COPYDATASTRUCT) As Int32
      Return SendMessageCopy(hwnd, wMsg, wParam, lParam)
   End Function

   Enum SendMessageTimeoutFlags As Int32
      SMTO_NORMAL = &H0
      SMTO_BLOCK = &H1
      SMTO_ABORTIFHUNG = &H2
      SMTO_NOTIMEOUTIFNOTHUNG = &H8
      SMTO_ERRORONEXIT = &H20
   End Enum

   <StructLayout(LayoutKind.Sequential)>
   Structure COPYDATASTRUCT
      Public dwData As IntPtr
      Public cbData As Int32
      Public lpData As IntPtr
   End Structure

   <StructLayout(LayoutKind.Sequential)>
   Public Structure PassaggioDatiDebug

      <VBFixedString(1024), MarshalAs(UnmanagedType.ByValArray, sizeconst:=1024)>
      Public Messaggio() As Char
      Public Mittente As UInt32
      Public Ticks As UInt32

      Public Function ToByteArray() As Byte()
         Dim outval() As Byte

         ' The buffer holds 1024 text bytes plus Len of each UInt32, which is 4, so 1032 bytes
         ' with indices 0 to 1031.
         ReDim outval(1024 + Len(Mittente) + Len(Ticks) - 1)
         Dim outtemp2() As Byte
         Dim outtemp() As Byte
         Dim tmpstring As String
         ReDim outtemp2(1023)
         tmpstring = New String(Messaggio)

         ' The text is cut or space-padded to exactly 1024 characters. One-byte characters encode
         ' to 1024 UTF-8 bytes, but multi-byte characters make the encoding longer, and only its
         ' first 1024 bytes are copied.
         If tmpstring.Length > 1024 Then
            tmpstring = tmpstring.Substring(0, 1024)
         End If
         tmpstring = tmpstring.PadRight(1024)
         outtemp = System.Text.Encoding.UTF8.GetBytes(tmpstring)
         Array.Copy(outtemp, outval, 1024)
         ReDim outtemp(0 To Len(Mittente) - 1)
         outtemp = BitConverter.GetBytes(Mittente)
         ' Mittente goes at offset 1024 and Ticks at 1028, each in BitConverter's byte order,
         ' which is the layout FromByteArray reads back.
         outtemp.CopyTo(outval, 1024)

         ReDim outtemp(0 To Len(Ticks) - 1)
         outtemp = BitConverter.GetBytes(Ticks)
         outtemp.CopyTo(outval, 1024 + Len(Mittente))
         Return outval
      End Function

      Public Sub FromByteArray(arione As Byte())

         ' A buffer of any length other than 1032 returns at once and leaves every field
         ' unchanged.
         If arione.Length <> StructureSize() Then Return

         Messaggio = CType(System.Text.Encoding.UTF8.GetString(arione, 0, 1024), Char())
         Mittente = BitConverter.ToUInt32(arione, 1024)
         Ticks = BitConverter.ToUInt32(arione, 1024 + Len(Mittente))

      End Sub

      Public Function StructureSize() As Integer
         Return 1024 + Len(Mittente) + Len(Ticks)
      End Function

   End Structure

   Public Sub SendDebugMessage(ByVal MyID As Integer, ByVal messaggio As String)
      On Error Resume Next
      ' Because of On Error Resume Next, any failure from here on is skipped silently. A zero
      ' handle from the lookup ends the call without sending anything.
      Dim hr As IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_LIVESTREAM_MSG_MANAGER")
      If CInt(hr) = 0 Then
         Exit Sub
      End If

      Dim dataio As New PassaggioDatiDebug
      ' TickCount can be negative; masking the Long with &HFFFFFFFF keeps the low 32 bits, so -1
      ' becomes 4294967295 and fits the UInteger.
      dataio.Ticks = CType(CLng(My.Computer.Clock.TickCount) And &HFFFFFFFFL, UInteger)
      dataio.Mittente = CType(MyID, UInteger)
      dataio.Messaggio = CType(messaggio, Char())
      Dim outtemp As Byte()

      ReDim outtemp(dataio.StructureSize)
      outtemp = dataio.ToByteArray

      ' The packet is placed in task memory so the receiving process can read it through lpData
      ' while the message is being handled.
      Dim ptr1 As IntPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(dataio.StructureSize)
      System.Runtime.InteropServices.Marshal.Copy(outtemp, 0, ptr1, dataio.StructureSize)

      Dim copyData As COPYDATASTRUCT = Nothing
      copyData.cbData = dataio.StructureSize
      copyData.dwData = IntPtr.Zero

      copyData.lpData = ptr1
      ptr1 = Nothing
      ' SendMessage returns only after the target has processed the message, so freeing the block
      ' on the next line happens after the receiver is done with it.
      SuperSendMessageCopy(hr, WM_COPYDATA, 101, copyData)
      System.Runtime.InteropServices.Marshal.FreeCoTaskMem(copyData.lpData)

   End Sub


   Public Sub SendDebugMultiMessage(ByVal MyID As Integer, ByVal ParamArray Vals() As Object)
      Dim st As String = ""

      For i = 0 To UBound(Vals)
         ' Each value contributes its StringaDaVariant text followed by a space, so the final
         ' string always ends with a trailing space when at least one value is passed.
         st &= StringaDaVariant(Vals(i)) & " "

      Next

      SendDebugMessage(MyID, st)

   End Sub

End Module
