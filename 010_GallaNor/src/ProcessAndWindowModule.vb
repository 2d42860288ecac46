' Finds, probes, starts and ends the external programs and windows of a wider tool suite.
' GetProcessNameFromKnownWindowName maps a message-window name to a process-name prefix. The
' existence, handle and kill routines then match running processes by a case-insensitive
' StartsWith on that prefix. The launch routines start a program in its own folder and then either
' wait for it to exit, poll up to 10 seconds for it to respond, or hand back the live Process.
' ExecProcess and the launch helpers share the module-level eventhandlerexecuted flag.
' CheckPreviousInstance keeps its named mutex in a module field, so ownership lasts as long as
' that field holds it.
Imports System.Text
Imports LandaVik

Public  Module ProcessAndWindowModule

    ''' <summary>
    ''' Values GetBinaryType writes into its ByRef argument. They are listed out of numeric order,
    ''' and SCS_64BIT_BINARY is 6.
    ''' </summary>
    Public Enum BinaryType As Integer
        SCS_32BIT_BINARY = 0 '  // A 32-bit Windows-based application
        SCS_64BIT_BINARY = 6 '  // A 64-bit Windows-based application
        SCS_DOS_BINARY = 1 '  '// An MS-DOS-based application
        SCS_OS216_BINARY = 5 '  // A 16-bit OS/2-based application
        SCS_PIF_BINARY = 3 '  // A PIF file that executes an MS-DOS-based application
        SCS_POSIX_BINARY = 4 '  // A POSIX-based application
        SCS_WOW_BINARY = 2 '  //   A 16-bit Windows-based application
    End Enum
    ''' <summary>
    ''' Win32 call that returns nonzero on success. It is used only by
    ''' GetapplicationPathandTypeByProcessName.
    ''' </summary>
    Private Declare Function GetBinaryType Lib "kernel32.dll" (ByVal lpApplicationName As String, ByRef lpBinaryType As BinaryType) As Integer

    Private Declare Function GetWindow Lib "user32.dll" Alias "GetWindow" (ByVal hWnd As System.IntPtr, ByVal uCmd As UInteger) As System.IntPtr


    ''' <summary>
    ''' ANSI FindWindow: passing Nothing for either argument leaves that criterion out of the
    ''' search, and it returns zero when no top-level window matches.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As System.IntPtr



    Private Declare Function GetDesktopWindow Lib "user32" () As System.IntPtr
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As System.IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Int32) As Int32

    Private Declare Function GetWindowTextA Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As System.IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Int32) As Int32
    Private Declare Function GetWindowTextLengthA Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As System.IntPtr) As Int32


    ''' <summary>
    ''' Returns Nothing when no window is found, which for an IntPtr is IntPtr.Zero, so callers test
    ''' for zero.
    ''' </summary>
    Public Function FilteredFindWindow(lpClassName As String, lpWindowName As String) As System.IntPtr
        Dim PtrWndFound As System.IntPtr
        PtrWndFound = FindWindow(lpClassName, lpWindowName)
        If PtrWndFound.ToInt32 <> 0 Then
            Return PtrWndFound
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' This is a case-insensitive prefix match, so "IxdeLio" is also satisfied by a running
    ''' IxdeLio2.
    ''' </summary>
    Public Function ProcessDefinedByWindowNameExists(ByVal lpWindowName As String) As Boolean
        Dim processcode As String

        ' A name missing from the table passes through unchanged, so a plain process name also
        ' works. An empty name gives an empty code, which every process name starts with, so the
        ' result is then True whenever any process is listed.
        processcode = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper
        Dim allProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
        For Each proc As System.Diagnostics.Process In allProcesses
            If NameOfRunningProcess(proc).ToUpper.StartsWith(processcode) Then Return True
        Next proc

        Return False

    End Function



    ''' <summary>
    ''' Same prefix test without the window-name table. Both sides are upper-cased, so "ectmain"
    ''' matches a running ECTMainMenu.
    ''' </summary>
    Public Function ProcessDefinedByProcessNameExists(processname As String) As Boolean

        Dim ps As New System.Diagnostics.Process
        For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            If NameOfRunningProcess(proc).ToUpper.StartsWith(processname.ToUpper) Then Return True
        Next proc

        Return False

    End Function

    ''' <summary>
    ''' The process name, or "" for a process that ended since the list was taken: Windows names
    ''' the processes in the list, Mono reads the name from the live process.
    ''' </summary>
    Private Function NameOfRunningProcess(ByVal proc As System.Diagnostics.Process) As String
        Try
            Return proc.ProcessName
        Catch ex As InvalidOperationException
            Return ""
        End Try
    End Function

    Public Function GetWindowHandlesFromWindowName(lpWindowName As String) As System.Collections.Generic.List(Of IntPtr)
        Return TorriRix.WindowInfo.GetWindowsWithTitle(lpWindowName)
    End Function

    ''' <summary>
    ''' The process list only acts as a gate: FindWindow is called only when a process with the
    ''' mapped prefix is running. Otherwise the result is zero.
    ''' </summary>
    Public Function GetWindowHandleFromWindowName(lpClassName As String, lpWindowName As String) As System.IntPtr
        Dim processcode As String
        Try

            processcode = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper

            ' ProcessName is read inside the filter, so a process that exits during listing
            ' throws. The outer Catch then turns that into IntPtr.Zero.
            Dim allProcesses As List(Of System.Diagnostics.Process) = System.Linq.Enumerable.Where(Of System.Diagnostics.Process)(System.Diagnostics.Process.GetProcesses(), Function(p) p.ProcessName.ToUpper.StartsWith(processcode)).ToList

            ' ToList never yields Nothing, so the Count test is the one that decides.
            If allProcesses Is Nothing Then Return Nothing
            If allProcesses.Count <= 0 Then Return Nothing

            ' The matched Process objects serve only as the gate and are closed and disposed
            ' before the window search.
            For i = 0 To allProcesses.Count - 1 Step 1
                allProcesses(i).Close()
                allProcesses(i).Dispose()
            Next
            Return FilteredFindWindow(lpClassName, lpWindowName)

        Catch

        End Try


        Return System.IntPtr.Zero


    End Function

    ''' <summary>
    ''' Matches the text anywhere in the main-window title, not only at its start, ignoring case.
    ''' For example, "osc" finds "ECT Oscilloscope". The first hit in list order wins, and processes
    ''' with no main window or a blank title are skipped.
    ''' </summary>
    Public Function FindProcessByStringBeginOfMainwindow(StringBegin As String) As IntPtr
        Dim ps As New System.Diagnostics.Process
        Dim p As System.Diagnostics.Process

        For Each p In System.Diagnostics.Process.GetProcesses
            If p.MainWindowHandle <> IntPtr.Zero Then
                If p.MainWindowTitle.Trim <> "" Then
                    If p.MainWindowTitle.ToUpper.Contains(StringBegin.ToUpper) = True Then Return p.MainWindowHandle
                End If
            End If
        Next p
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Exact-name lookup of the process-name prefix that belongs to a known window name. Any other
    ''' name is returned as given.
    ''' </summary>
    Public Function GetProcessNameFromKnownWindowName(windowname As String) As String

        Select Case windowname
            Case "TELLARODN_ASAP3_MSG_MANAGER" : Return "ECTASAP3"
            Case "TELLARODN_MAINMENU_MSG_MANAGER" : Return "ECTMainMenu"
            Case "TELLARODN_CALIBRATION_MSG_MANAGER" : Return "DalmeTra"
            Case "TELLARODN_DISPLAY_MSG_MANAGER" : Return "MelriZa"
            Case "TELLARODN_DEVICELIST_MSG_MANAGER" : Return "IxdeLio"
            Case "TELLARODN_DEVICEEDITOR2_MSG_MANAGER" : Return "IxdeLio2"
            Case "TELLARODN_PROGRAMMER_MSG_MANAGER" : Return "ZenteVex"
            Case "ECT Charting Tool" : Return "ECTChartingTool"
            Case "ECT Oscilloscope" : Return "EvteLio"
            Case "ECServer TCP/IP" : Return "ecucommserver"
            Case "TELLARODN_LIVESTREAM_MSG_MANAGER" : Return "LiveStream"
            Case Else : Return windowname
        End Select

    End Function

    ''' <summary>
    ''' Ends every process whose name starts with the mapped code. A process that cannot be
    ''' killed is skipped, and the rest are still killed.
    ''' </summary>
    Public Sub KillProcessByWindowName(lpWindowName As String)
        Dim processcode As String
        Try

            processcode = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper

            ' If reading a name throws while this list is built, the outer Catch ends the call
            ' before any process is killed.
            Dim allProcesses As List(Of System.Diagnostics.Process) = System.Linq.Enumerable.Where(Of System.Diagnostics.Process)(System.Diagnostics.Process.GetProcesses(), Function(p) p.ProcessName.ToUpper.StartsWith(processcode)).ToList

            If allProcesses Is Nothing Then Exit Sub
            If allProcesses.Count <= 0 Then Exit Sub

            For i = 0 To allProcesses.Count - 1 Step 1
                ' A Kill failure is swallowed per process, so the loop goes on to close and
                ' dispose the same entry and continue with the next.
                Try
                    allProcesses(i).Kill()
                Catch
                End Try
                allProcesses(i).Close()
                allProcesses(i).Dispose()
            Next


        Catch

        End Try

    End Sub


    ''' <summary>
    ''' ApplicationPath starts at "", but ApplicationBinaryType is left untouched unless a match is
    ''' found, so it keeps the caller's value on no match.
    ''' </summary>
    Public Sub GetapplicationPathandTypeByProcessName(ProcessName As String, ByRef ApplicationPath As String, ByRef ApplicationBinaryType As BinaryType)
        ApplicationPath = ""
        Dim ps As New System.Diagnostics.Process
        For Each proc As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            ' Under Mono the name is read when asked: a process that has exited since it was
            ' listed throws, and is passed over.
            Dim name = ""
            Try
                name = proc.ProcessName
            Catch ex As InvalidOperationException

            End Try
            ' Only the process name is upper-cased here, so a match needs ProcessName to be passed
            ' already in upper case.
            If name.ToUpper.StartsWith(ProcessName) Then
                Try
                    ' Modules(0) is the main module, whose FileName is the executable path.
                    ' Reading it can throw, and then ApplicationPath stays "".
                    ApplicationPath = proc.Modules(0).FileName
                    Try
                        GetBinaryType(ApplicationPath, ApplicationBinaryType)
                    Catch ex As Exception

                    End Try


                Catch ex As Exception

                End Try
                ' Only the first matching process is used, even when reading its path or type
                ' failed.
                Exit For
            End If
        Next proc
    End Sub

    Public Function MainManuModuleIsNOTRunning() As Boolean
        ' Looks for processes whose names start with "ECTMainMenu", by way of the window-name
        ' table.
        Return Not ProcessDefinedByWindowNameExists("TELLARODN_MAINMENU_MSG_MANAGER")
    End Function


    ''' <summary>
    ''' Encodes a form state as the enum's number (Normal 0, Minimized 1, Maximized 2). Any other
    ''' state is stored as Normal.
    ''' </summary>
    Public Function WindowStateInNumero(WindowState As Windows.Forms.FormWindowState) As Int16
        If WindowState = Windows.Forms.FormWindowState.Maximized Then
            Return FormWindowState.Maximized
        ElseIf WindowState = Windows.Forms.FormWindowState.Minimized Then
            Return FormWindowState.Minimized
        Else
            Return FormWindowState.Normal
        End If
    End Function

    ''' <summary>
    ''' Inverse of WindowStateInNumero: 1 gives Minimized, 2 gives Maximized, and every other
    ''' number, such as 0 or 7, gives Normal.
    ''' </summary>
    Public Function NumeroInWindowState(WindowStateNumero As Int16) As Windows.Forms.FormWindowState
        If WindowStateNumero = Windows.Forms.FormWindowState.Maximized Then
            Return FormWindowState.Maximized
        ElseIf WindowStateNumero = Windows.Forms.FormWindowState.Minimized Then
            Return FormWindowState.Minimized
        Else
            Return FormWindowState.Normal
        End If
    End Function


    ''' <summary>
    ''' Blocks the calling thread until the program exits and returns its exit code. The working
    ''' directory is the program's own folder. Start throws if the file cannot be run.
    ''' </summary>
    Public Function ExecProcessAndWait(FileName As String, Optional commandline As String = "") As Int32
        Dim folder As String

        folder = System.IO.Path.GetDirectoryName(FileName)

        Dim p As New System.Diagnostics.Process With {.StartInfo = New System.Diagnostics.ProcessStartInfo With {.WorkingDirectory = folder, .FileName = FileName, .Arguments = commandline, .WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal}}
        p.Start()
        p.WaitForExit()

        Dim code As Int32 = p.ExitCode
        p.Dispose()
        Return code

    End Function
    ''' <summary>
    ''' Set to False by each launcher and to True only by ProcessExitHandler. ExecProcess polls it.
    ''' </summary>
    Private eventhandlerexecuted As Boolean

    ''' <summary>
    ''' True only if the program started and, within 10 seconds, was seen running with either no
    ''' main window or a responding one.
    ''' </summary>
    Public Function ExecProcessAndLetGo(FileName As String, Optional commandline As String = "") As Boolean
        Dim Success As Boolean
        Dim folder As String
        eventhandlerexecuted = False
        ' Mono takes a program's folder (where its libraries are looked for) from the path as written.
        FileName = FileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar)

        folder = System.IO.Path.GetDirectoryName(FileName)

        Dim p As New System.Diagnostics.Process
        p.StartInfo.WorkingDirectory = folder
        p.StartInfo.FileName = FileName
        p.StartInfo.Arguments = commandline
        p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        Success = p.Start() 'Start the process
        Dim respondedok As Boolean = False

        If Success Then

            Dim chronometro As New Stopwatch
            chronometro.Start()


            ' Busy loop with no pause. If the program exits before it is seen responding, the loop
            ' runs the full 10 seconds and the result is False.
            Do
                If p.HasExited = False Then
                    p.Refresh()
                    ' A process without a main window counts as responding, as Windows answers it
                    ' (Mono has no windows to ask and always answers False).
                    If p.MainWindowHandle = IntPtr.Zero OrElse p.Responding Then
                        respondedok = True
                        Exit Do
                    End If
                End If

            Loop Until chronometro.ElapsedMilliseconds >= 10000

        End If

        ' Dispose releases only this Process object. The started program keeps running.
        p.Dispose()
        Return (Success And respondedok)

    End Function

    ''' <summary>
    ''' Returns the running Process, which the caller then owns and must dispose. Returns Nothing if
    ''' the start fails or the program is not seen responding within 10 seconds; in the latter case
    ''' a still-running program is killed.
    ''' </summary>
    Public Function ExecProcessLetGoAndReturnProcess(FileName As String, Optional commandline As String = "") As System.Diagnostics.Process
        Dim Success As Boolean
        Dim folder As String
        eventhandlerexecuted = False

        folder = System.IO.Path.GetDirectoryName(FileName)

        Dim p As New System.Diagnostics.Process
        p.StartInfo.WorkingDirectory = folder
        p.StartInfo.FileName = FileName
        p.StartInfo.Arguments = commandline
        p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        Success = p.Start() 'Start the process
        Dim respondedok As Boolean = False

        If Success Then

            Dim chronometro As New Stopwatch
            chronometro.Start()


            Do
                If p.HasExited = False Then
                    p.Refresh()
                    ' Unlike ExecProcessAndLetGo, this relies on Responding alone, with no
                    ' allowance for a missing main window.
                    If p.Responding Then
                        respondedok = True
                        Exit Do
                    End If
                End If

            Loop Until chronometro.ElapsedMilliseconds >= 10000

            If respondedok = False Then
                If p.HasExited = False Then p.Kill()
                p.Close()
                p.Dispose()
                p = Nothing
            End If

        End If

        ' Also covers Start returning False, where the object was never disposed above.
        If (Success And respondedok) = False Then p = Nothing

        Return p

    End Function


    ''' <summary>
    ''' Returns -1 when the file does not exist. Returns 1 when the start fails or WaitForExit is
    ''' False. Otherwise it returns the program's exit code.
    ''' </summary>
    Public Function ExecProcess(FileName As String, Optional commandline As String = "", Optional WaitForExit As Boolean = False) As Int32

        Dim Success As Boolean
        Dim folder As String
        folder = ""
        ' "explorer" (any case) skips the existence check and the folder lookup, so it starts with
        ' an empty working directory and is resolved by the system.
        If FileName.ToLower <> "explorer" Then
            ' Mono takes a program's folder (where its libraries are looked for) from the path as written.
            FileName = FileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            If System.IO.File.Exists(FileName) = False Then Return -1
            folder = System.IO.Path.GetDirectoryName(FileName)
        End If
        eventhandlerexecuted = False



        Dim p As New System.Diagnostics.Process
        p.StartInfo.WorkingDirectory = folder
        p.StartInfo.FileName = FileName
        p.StartInfo.Arguments = commandline
        p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
        Success = p.Start() 'Start the process
        Dim exitcode As Int32 = 1
        If Success Then
            If WaitForExit Then
                ' eventhandlerexecuted is shared by the whole module, so the process's own exit
                ' state is checked as well.
                eventhandlerexecuted = False
                AddHandler p.Exited, AddressOf ProcessExitHandler
                p.EnableRaisingEvents = True
                ' Sleeping 100 ms and then pumping the Windows Forms message queue keeps the UI
                ' alive while waiting. It also means other UI event handlers can run during this
                ' call.
                Do
                    System.Threading.Thread.Sleep(100)
                    System.Windows.Forms.Application.DoEvents()
                Loop Until eventhandlerexecuted OrElse p.HasExited
                ' ExitCode is only valid once the process has exited, which both exit conditions
                ' of the loop guarantee.
                exitcode = p.ExitCode
                RemoveHandler p.Exited, AddressOf ProcessExitHandler
                If p.HasExited = False Then p.Kill()
                p.Close()

            Else
                Dim startz As Long
                startz = Environment.TickCount
                ' Polls for up to 10 seconds, by TickCount, until the program responds. The return
                ' value stays 1 either way.
                Do
                    If p.HasExited = False Then
                        p.Refresh()
                        If p.Responding Then Exit Do
                    End If
                Loop Until Environment.TickCount - startz >= 10000
                p.Close()


            End If

        End If


        Return exitcode
    End Function

    ''' <summary>
    ''' Exited handler. With no SynchronizingObject it runs on a thread-pool thread, and all it does
    ''' is raise the shared flag.
    ''' </summary>
    Private Sub ProcessExitHandler(ByVal a As Object, ByVal b As EventArgs)
        eventhandlerexecuted = True
    End Sub
    ''' <summary>
    ''' Sends the clear-calibration-password message, with DescriptorType and the 1-based
    ''' calibration index as its parameters, to the display, calibration and main-menu windows in
    ''' that order. Windows whose processes are not running are skipped, and vbNullString and
    ''' Nothing both pass a null class name.
    ''' </summary>
    Public Sub CalibrationPasswordNeedsToBeCleared(DescriptorType As Int32, Calibration1basedIndex As Int32)
        Dim wnd As System.IntPtr

        wnd = GetWindowHandleFromWindowName(vbNullString, "TELLARODN_DISPLAY_MSG_MANAGER")
        If wnd.ToInt32() <> 0 Then
            MessageModule.SuperSendMessage(wnd, LandaVik.LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If

        wnd = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If wnd.ToInt32() <> 0 Then
            MessageModule.SuperSendMessage(wnd, LandaVik.LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If


        wnd = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
        If wnd.ToInt32() <> 0 Then
            MessageModule.SuperSendMessage(wnd, LandaVik.LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If

    End Sub


    Public Sub PortaInPrimoPianoLaWindow(ByRef frm As Windows.Forms.Form)

        frm.BringToFront()

    End Sub

    ''' <summary>
    ''' Holding the Mutex here keeps it referenced after CheckPreviousInstance returns, so the mutex
    ''' stays open.
    ''' </summary>
    Private instanceMutex As System.Threading.Mutex

    Public Function CheckPreviousInstance() As Boolean
        'controllo se c'è già una app con lo stesso nome attivo
        Dim Mew As System.Threading.Mutex

        ' A backslash in a kernel object name is a namespace separator, so the path is flattened.
        ' For example, C:\App\x.exe becomes the name C:_App_x.exe.
        Dim pname As String = System.Windows.Forms.Application.ExecutablePath.Replace("\", "_")
        Mew = New System.Threading.Mutex(False, pname) ' istanziamento del Mutex
        instanceMutex = Mew

        'provo ad acquisirlo
        If Mew.WaitOne(1, True) Then
            Return True
        Else
            Return False
        End If


    End Function

End Module
