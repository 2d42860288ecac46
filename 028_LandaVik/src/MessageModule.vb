' Packs a debug text, a sender number and a tick count into a fixed 1032-byte block and delivers
' it to another process's window as a WM_COPYDATA message; it also wraps the user32 SendMessage
' calls. SendDebugMessage finds the receiving window by title through
' GetWindowHandleFromWindowName and fills a PassaggioDatiDebug. It serializes that with
' ToByteArray, copies the bytes into unmanaged memory, points a COPYDATASTRUCT at them and sends
' it synchronously before freeing the memory. SendDebugMultiMessage joins several values into one
' text and takes the same path. FromByteArray reverses the layout and ignores any array whose
' length differs from StructureSize.
Option Explicit On

Imports System.Runtime.InteropServices

Public Module MessageModule
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'NEW ELECTRONIC CALIBRATION MESSAGE STRUCTURE (LIVESTREAM DEBUG)
    <StructLayout(LayoutKind.Sequential)>
    Public Structure PassaggioDatiDebug
        '
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1024)> <VBFixedString(1024)> Dim Messaggio() As Char ' messaggio di debug
        '
        Dim Mittente As UInt32 ' 4 bytes
        ''' <summary>
        ''' Sender and tick count follow the text in the byte block, each as 4 bytes in
        ''' BitConverter's machine byte order.
        ''' </summary>
        Dim Ticks As UInt32 ' 4 byte
        '
        Public Function ToByteArray() As Byte()
            '
            Dim myByteArr() As Byte = {}
            Dim myByteArrPRM() As Byte = {}
            Dim strPRM As String = ""

            ' Len of a UInt32 field is 4, so the block is 1024 + 4 + 4 = 1032 bytes: text at
            ' offsets 0 to 1023, Mittente at 1024 to 1027, Ticks at 1028 to 1031.
            ReDim myByteArr(0 To (1024 + Len(Mittente) + Len(Ticks)) - 1)
            '
            ReDim myByteArrPRM(0 To 1024 - 1)
            strPRM = New String(Me.Messaggio)
            '
            If strPRM.Length > 1024 Then strPRM = strPRM.Substring(0, 1024)
            ' Padding with spaces makes short messages still fill the text area; for example "OK"
            ' becomes "OK" followed by 1022 spaces.
            strPRM = strPRM.PadRight(1024)
            ' Only the first 1024 bytes of the UTF-8 encoding are copied. For plain ASCII text
            ' that is exactly the padded string, while characters that encode to several bytes
            ' push the tail of the text past the copied range.
            Array.Copy(System.Text.Encoding.UTF8.GetBytes(strPRM), myByteArr, 1024)
            '
            ReDim myByteArrPRM(0 To Len(Mittente) - 1)
            ' Mittente goes at offset 1024 and Ticks directly after it at 1028, matching the
            ' offsets FromByteArray reads.
            BitConverter.GetBytes(Mittente).CopyTo(myByteArr, 1024)
            '
            ReDim myByteArrPRM(0 To Len(Ticks) - 1)
            BitConverter.GetBytes(Ticks).CopyTo(myByteArr, 1024 + Len(Mittente))
            '
            ToByteArray = myByteArr
        End Function

        ''' <summary>
        ''' Rebuilds the fields from a block laid out by ToByteArray; an array of any other length
        ''' leaves the structure unchanged. The text is decoded as UTF-8 and comes back with its
        ''' padding spaces.
        ''' </summary>
        Public Sub FromByteArray(ByVal arione() As Byte)
            '
            If arione.Length = Me.StructureSize Then
                Messaggio = System.Text.Encoding.UTF8.GetString(arione, 0, 1024)
                Mittente = BitConverter.ToUInt32(arione, 1024)
                Ticks = BitConverter.ToUInt32(arione, 1024 + Len(Mittente))
            End If
            '
        End Sub

        ''' <summary>
        ''' One size is used by both directions of the conversion and by SendDebugMessage for its
        ''' unmanaged buffer: 1024 + 4 + 4 = 1032.
        ''' </summary>
        Public Function StructureSize() As Integer
            '
            StructureSize = 1024 + Len(Mittente) + Len(Ticks) ' should be 1024 + 4 + 4
            '
        End Function
    End Structure
    '
    Public Const HWND_BROADCAST = &HFFFF
    ''' <summary>
    ''' WM_COPYDATA is the Win32 message that passes a block of bytes to a window in another
    ''' process, with the system copying the data described by COPYDATASTRUCT into the receiver.
    ''' </summary>
    Public Const WM_COPYDATA = &H4A
    ''' <summary>
    ''' The sequential layout matches the native COPYDATASTRUCT: dwData is a caller-defined value,
    ''' cbData the byte count and lpData the pointer to the bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure
    '
    Public Enum SendMessageTimeoutFlags As Integer
        ''' <summary>
        ''' The values match the Win32 SMTO_ flags; SuperSendMessageTimeOut passes SMTO_ABORTIFHUNG.
        ''' </summary>
        SMTO_NORMAL = 0
        SMTO_BLOCK = 1
        SMTO_ABORTIFHUNG = 2
        SMTO_NOTIMEOUTIFNOTHUNG = 8
        SMTO_ERRORONEXIT = 32
    End Enum
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' REFERENCE  > https://docs.microsoft.com/it-it/dotnet/visual-basic/programming-guide/interop/examples-of-dllimport-in-visual-basic
    <DllImport("User32", EntryPoint:="SendMessageTimeoutA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function SendMessageTimeout(
     ByVal p0 As IntPtr,
     ByVal p1 As Int32,
     ByVal p2 As Int32,
     ByVal p3 As Int32,
     ByVal p4 As SendMessageTimeoutFlags,
     ByVal p5 As Int32,
     ByRef p6 As IntPtr) As Int32

    End Function
    '
    <DllImport("User32", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function SendMessage(ByVal p0 As IntPtr,
     ByVal p1 As Int32,
     ByVal p2 As Int32,
     ByVal p3 As Int32) As Int32

    End Function
    '
    <DllImport("user32", EntryPoint:="SendMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function SendMessageCopy(
     ByVal p0 As IntPtr,
     ByVal wMsg As Int32,
     ByVal wParam As Int32,
     ByRef lParam As COPYDATASTRUCT) As Int32
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SuperSendMessageTimeOut(ByVal hwnd As IntPtr,
                                             ByVal wMsg As Integer,
                                             ByVal wParam As Integer,
                                             ByVal lParam As Integer,
                                             ByVal msTimeOut As Integer) As Integer
        '
        Dim Risultato As Integer = 0
        ' The call returns zero when it fails or msTimeOut milliseconds pass, and with
        ' SMTO_ABORTIFHUNG it returns at once if the target thread is judged hung. That return
        ' value is what the caller receives.
        Dim WinRisultato As IntPtr = IntPtr.Zero
        Dim myStopwatch As New Stopwatch

        myStopwatch.Start()
        '
        Risultato = SendMessageTimeout(hwnd, wMsg, wParam, lParam, SendMessageTimeoutFlags.SMTO_ABORTIFHUNG, msTimeOut, WinRisultato)
        myStopwatch.Stop()
        '
        SuperSendMessageTimeOut = Risultato
        '
    End Function

    ''' <summary>
    ''' Blocks until the target window has processed the message, with no timeout.
    ''' </summary>
    Public Function SuperSendMessage(ByVal hwnd As IntPtr,
                                     ByVal wMsg As Integer,
                                     ByVal wParam As Integer,
                                     ByVal lParam As Integer) As Integer
        '
        Return SendMessage(hwnd, wMsg, wParam, lParam)
        '
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function SuperSendMessageCopy(ByVal hwnd As IntPtr,
                                         ByVal wMsg As Integer,
                                         ByVal wParam As Integer,
                                         ByRef lParam As COPYDATASTRUCT) As Integer
        '
        Return SendMessageCopy(hwnd, wMsg, wParam, lParam)
        '
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub SendDebugMessage(ByVal MyID As Integer, ByVal messaggio As String)
        ' Any runtime error makes execution continue with the next statement, so a failure in this
        ' debug path is not raised to the caller.
        On Error Resume Next
        ' A nonzero handle comes back only if a process with the mapped name prefix is running and
        ' a window with this title exists; otherwise nothing is sent.
        Dim Prm As IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_LIVESTREAM_MSG_MANAGER")
        '
        If Prm <> 0 Then
            Dim MyPassaggio As New PassaggioDatiDebug
            ' DEBUG
            MyPassaggio.Ticks = CUInt(CLng(My.Computer.Clock.TickCount) And &HFFFFFFFFL)
            ' A negative MyID cannot convert to UInt32; that error is passed over by the error
            ' handler and Mittente stays 0.
            MyPassaggio.Mittente = CUInt(MyID)
            MyPassaggio.Messaggio = messaggio.ToCharArray()
            '
            Dim myObjArr() As Byte = {}
            ReDim Preserve myObjArr(0 To MyPassaggio.StructureSize)
            myObjArr = MyPassaggio.ToByteArray
            '
            Dim P As IntPtr = Marshal.AllocCoTaskMem(MyPassaggio.StructureSize)
            Marshal.Copy(myObjArr, 0, P, MyPassaggio.StructureSize)
            '
            Dim M As New COPYDATASTRUCT
            M.cbData = MyPassaggio.StructureSize
            M.dwData = IntPtr.Zero
            M.lpData = P
            ' The pointer lives on in M.lpData, which is the value freed below.
            P = Nothing
            SuperSendMessageCopy(Prm, WM_COPYDATA, 101, M)
            Marshal.FreeCoTaskMem(M.lpData)
        End If
    End Sub
    '
    Public Sub SendDebugMultiMessage(ByVal MyID As Integer, ByVal ParamArray Vals() As Object)
        ' Each value is converted by StringaDaVariant and followed by one space. With no values,
        ' UBound is -1, the loop does not run, and an empty text is sent.
        Dim sMessagges As String = ""
        Dim i As Integer
        For i = 0 To UBound(Vals)
            sMessagges = sMessagges + StringaDaVariant(Vals(i)) + " "
        Next
        SendDebugMessage(MyID, sMessagges)
    End Sub
    '
End Module

''' <summary>
''' Level (message ID) of a debug message sent with SendDebugMessage.
''' </summary>
Public Enum DebugLevelEnum As Integer
    BasicLevel = 0
End Enum
