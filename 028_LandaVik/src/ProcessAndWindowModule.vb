' Finds, starts, stops and signals other processes through their process names and window titles.
' A fixed table maps known window titles to process-name prefixes. The lookups compare process
' names by case-insensitive prefix, then resolve a window handle with FindWindow and send
' notifications to it with SuperSendMessage. The launchers start an executable in its own folder
' and either wait for it to exit or poll up to ten seconds for it to respond. ExitionTimeout is a
' module-level flag shared by the launchers and the Exited handler, and CheckPreviousInstance
' keeps a named mutex in a module field.
Option Explicit On

Imports TorriRix
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms

Public Module ProcessAndWindowModule
    ' REFERENCE  > https://docs.microsoft.com/it-it/dotnet/visual-basic/programming-guide/interop/examples-of-dllimport-in-visual-basic
    Public Enum BinaryType As Integer
        ''' <summary>
        ''' The values match the codes that the Win32 GetBinaryType call reports for an executable
        ''' file.
        ''' </summary>
        SCS_32BIT_BINARY = 0
        SCS_64BIT_BINARY = 6
        SCS_DOS_BINARY = 1
        SCS_OS216_BINARY = 5
        SCS_PIF_BINARY = 3
        SCS_POSIX_BINARY = 4
        SCS_WOW_BINARY = 2
    End Enum
    ''' <summary>
    ''' The ANSI export returns nonzero on success and writes the detected kind into the second
    ''' argument.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetBinaryTypeA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetBinaryType(ByVal p0 As String, ByRef p1 As ProcessAndWindowModule.BinaryType) As Integer
        '
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' GET CHILD WINDOW HANDLE
    <DllImport("user32.dll", EntryPoint:="GetWindow", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetWindow(ByVal hWnd As IntPtr, ByVal wCmd As UInt32) As IntPtr

    End Function
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' RICERCA FINESTRA
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <DllImport("User32", EntryPoint:="FindWindowA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function FindWin(ByVal p0 As String, ByVal p1 As String) As IntPtr

    End Function

    <DllImport("User32", EntryPoint:="GetDesktopWindow", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetDesktopWindow() As IntPtr

    End Function

    <DllImport("User32", EntryPoint:="GetClassNameA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetClassName(ByVal p0 As IntPtr, ByVal p1 As System.Text.StringBuilder, ByVal p2 As Int32) As Int32

    End Function

    <DllImport("User32", EntryPoint:="GetWindowTextA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetWindowText(ByVal p0 As IntPtr, ByVal p1 As System.Text.StringBuilder, ByVal p2 As Int32) As Int32

    End Function

    <DllImport("User32", EntryPoint:="GetWindowTextLengthA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function GetWindowTextLength(ByVal p0 As IntPtr) As Int32

    End Function

    ''' <summary>
    ''' Either argument may be Nothing so that any class or any title matches; a zero handle means
    ''' no window was found.
    ''' </summary>
    Public Function FilteredFindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
        '
        Dim Risultato As IntPtr = FindWin(lpClassName, lpWindowName)
        '
        If Risultato.ToInt32 <> 0 Then
            FilteredFindWindow = Risultato
        Else
            FilteredFindWindow = IntPtr.Zero
        End If

    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' RICERCA DEL NOME DEL PROCESSO DI UN RELATIVA FINESTRA
    ' IN CASO DI FINESTRE MULTIPLE DELLO STESSO PROCESSO IL PROCESSNAME
    ' RELATIVO SARA' IL PRIMO
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ProcessDefinedByWindowNameExists(ByVal lpWindowName As String) As Boolean
        ' The match is a case-insensitive prefix. "IxdeLio" therefore also matches
        ' IxdeLio2 processes.
        Dim ProcessName As String = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper
        '
        For Each item As Process In Process.GetProcesses()
            ' A process that ends after the list was taken has no name any more and is skipped.
            Try
                If item.ProcessName.ToUpper.StartsWith(ProcessName) Then
                    Return True
                End If
            Catch ex As InvalidOperationException
            End Try
        Next item
        '
        ProcessDefinedByWindowNameExists = False
        '
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' AVENDO UN PROCESSNAME NUDO E CRUDO VEDE SE E IN GIRO
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ProcessDefinedByProcessNameExists(ByVal processname As String) As Boolean
        '
        Dim myProcess As New Process
        '
        For Each myProcess In Process.GetProcesses()
            '
            If myProcess.ProcessName.ToUpper.StartsWith(processname.ToUpper) = True Then
                ' The given name is used as is, without the window-title mapping, and any prefix
                ' match counts, so "ABC" matches a process named "ABCD".
                Return True
            End If
        Next myProcess
        '
        ProcessDefinedByProcessNameExists = False
        '
    End Function
    '
    Public Function GetWindowHandlesFromWindowName(ByVal lpWindowName As String) As List(Of IntPtr)
        ' GIVES BACK THE HANDLES OF THE WINDOWS WHOSE TITLE MATCHES THE INPUT STRING 'lpWindowName'
        Return WindowInfo.GetWindowsWithTitle(lpWindowName)
    End Function
    '
    Public Function GetWindowHandleFromWindowName(ByVal lpClassName As String,
                                                  ByVal lpWindowName As String) As IntPtr
        ' IN CASO DI FINESTRE MULTIPLE DELLO STESSO PROCESSO IL PROCESSNAME RELATIVO SARA' IL PRIMO
        Try
            ' The window is searched for only if a process with the mapped name prefix is running.
            ' A title missing from the table is used itself as the prefix.
            Dim ProcessName As String = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper
            Dim lista As List(Of Process) = Process.GetProcesses.Where(Function(p) (p.ProcessName.ToUpper.StartsWith(ProcessName))).ToList()
            '
            If (Not lista Is Nothing) AndAlso lista.Count > 0 Then
                For i As Integer = 0 To lista.Count - 1
                    ' Close and Dispose release only the local Process objects; the processes
                    ' themselves keep running.
                    lista(i).Close()
                    lista(i).Dispose()
                Next i
                '
                Return FilteredFindWindow(lpClassName, lpWindowName)
            End If
            '
        Catch

        End Try
        ' Reached when no matching process exists or any step threw; the callers shown compare the
        ' result with zero.
        GetWindowHandleFromWindowName = IntPtr.Zero
    End Function
    '
    Public Function FindProcessByStringBeginOfMainwindow(ByVal StringBegin As String) As IntPtr
        ' RICERCA PROCESSO AVENDO UN PEZZO DEL TITOLO DELLA FINESTRA PRINCIPALE
        Dim myProcess As New Process
        '
        For Each myProcess In Process.GetProcesses()
            Dim myprc As Process = myProcess
            '
            If myprc.MainWindowHandle <> IntPtr.Zero Then
                If myprc.MainWindowTitle.Trim <> "" Then
                    If myprc.MainWindowTitle.ToUpper.Contains(StringBegin.ToUpper) Then
                        ' The result is the main window handle, not a process ID.
                        FindProcessByStringBeginOfMainwindow = myprc.MainWindowHandle
                        Exit Function
                    End If
                    '
                End If
            End If
            '
        Next
        '
        FindProcessByStringBeginOfMainwindow = IntPtr.Zero
    End Function
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' QUESTA FUNZIONE RITORNA IL PROCESSNAME DEL PROCESSNO
    ' CHE VISUALIZZA BENE UNA DATA WINDOWS NAME
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetProcessNameFromKnownWindowName(ByVal windowname As String) As String
        ' The match is exact and case-sensitive. Titles not in the table come back unchanged, so
        ' callers may also pass a process name. For example, the calibration title maps to
        ' "DalmeTra", which then matches any process whose upper-cased name starts with
        ' "DALMETRA".
        Select Case windowname
            Case "TELLARODN_ASAP3_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "ECTASAP3"
            Case "TELLARODN_MAINMENU_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "ECTMainMenu"
            Case "TELLARODN_CALIBRATION_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "DalmeTra"
            Case "TELLARODN_DISPLAY_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "MelriZa"
            Case "TELLARODN_DEVICELIST_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "IxdeLio"
            Case "TELLARODN_DEVICEEDITOR2_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "IxdeLio2"
            Case "TELLARODN_PROGRAMMER_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "ZenteVex"
            Case "ECT Charting Tool"
                GetProcessNameFromKnownWindowName = "ECTChartingTool"
            Case "ECT Oscilloscope"
                GetProcessNameFromKnownWindowName = "EvteLio"
            Case "ECServer TCP/IP"
                GetProcessNameFromKnownWindowName = "ecucommserver"
            Case "TELLARODN_LIVESTREAM_MSG_MANAGER"
                GetProcessNameFromKnownWindowName = "LiveStream"
            Case Else
                GetProcessNameFromKnownWindowName = windowname
        End Select
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub KillProcessByWindowName(ByVal lpWindowName As String)
        Try
            ' Every process whose name starts with the mapped name is killed.
            ' "TELLARODN_DEVICELIST_MSG_MANAGER" therefore also kills IxdeLio2.
            Dim ProcessName As String = GetProcessNameFromKnownWindowName(lpWindowName).ToUpper
            Dim lista As List(Of Process) = Process.GetProcesses.Where(Function(p) (p.ProcessName.ToUpper.StartsWith(ProcessName))).ToList()
            '
            If (Not lista Is Nothing) AndAlso lista.Count > 0 Then
                ' A process that cannot be killed is skipped, and the rest of the list is still
                ' killed.
                For i As Integer = 0 To lista.Count - 1
                    Try
                        lista(i).Kill()
                    Catch
                    End Try
                    ' Close and Dispose still run after a failed Kill.
                    lista(i).Close()
                    lista(i).Dispose()
                Next i
            End If
        Catch
        End Try
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' PRENDE IL PATH LE INFORMAZIONI DI UN PROGRAMMA A PARTIRE DAL PROCESSNAME INTERNO
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub GetapplicationPathandTypeByProcessName(ByVal ProcessName As String, ByRef ApplicationPath As String, ByRef ApplicationBinaryType As ProcessAndWindowModule.BinaryType)
        '
        ApplicationPath = ""
        '
        Dim myprc As New Process
        '
        For Each myprc In Process.GetProcesses()
            '
            '
            If myprc.ProcessName.ToUpper.StartsWith(ProcessName) = True Then
                ' ProcessName is compared with upper-cased process names without being upper-cased
                ' itself, so it must be passed in upper case to match. Only the first matching
                ' process is used, even if reading its modules fails and leaves ApplicationPath
                ' empty.
                Try
                    '
                    ApplicationPath = myprc.Modules(0).FileName
                    '
                    Try
                        ' When no process matches, ApplicationBinaryType keeps the value passed
                        ' in.
                        GetBinaryType(ApplicationPath, ApplicationBinaryType)
                    Catch ex As Exception

                    End Try
                    '
                Catch ex As Exception

                End Try
                '
                Exit Sub
            End If
            '
        Next myprc
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function MainManuModuleIsNOTRunning() As Boolean
        ' True when no process with the main menu's mapped name prefix is running.
        MainManuModuleIsNOTRunning = Not ProcessDefinedByWindowNameExists("TELLARODN_MAINMENU_MSG_MANAGER")
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' GESTIONE DELLO STATO DELLA FINESTRA SALVA SU NUMERICI
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function WindowStateInNumero(ByVal WindowState As FormWindowState) As Short
        ' Encodes the state for storage as 2 Maximized, 1 Minimized, 0 Normal. NumeroInWindowState
        ' reverses it and turns any other number into Normal.
        If WindowState = FormWindowState.Maximized Then
            WindowStateInNumero = 2
        ElseIf WindowState = FormWindowState.Minimized Then
            WindowStateInNumero = 1
        Else
            WindowStateInNumero = 0
        End If
    End Function

    Public Function NumeroInWindowState(ByVal WindowStateNumero As Short) As FormWindowState
        If WindowStateNumero = 2 Then
            NumeroInWindowState = FormWindowState.Maximized
        ElseIf WindowStateNumero = 1 Then
            NumeroInWindowState = FormWindowState.Minimized
        Else
            NumeroInWindowState = FormWindowState.Normal
        End If
    End Function
    '
    Public Function ExecProcessAndWait(ByVal FileName As String, Optional ByVal commandline As String = "") As Integer
        '
        Dim applicationpath As String = Path.GetDirectoryName(FileName)
        ' The working directory is the executable's own folder. Start raises an exception if the
        ' file cannot be started, and nothing here catches it.
        Dim myProcess As New Process
        myProcess.StartInfo.WorkingDirectory = applicationpath
        myProcess.StartInfo.FileName = FileName
        myProcess.StartInfo.Arguments = commandline
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        '
        myProcess.Start()
        ' WaitForExit blocks the calling thread until the child ends, so a calling form stops
        ' repainting meanwhile.
        myProcess.WaitForExit()
        ExecProcessAndWait = myProcess.ExitCode
        myProcess.Dispose()
        '
    End Function

    '
    Dim ExitionTimeout As Boolean = False
    ''' <summary>
    ''' Returns True only if the process started and was seen running and responding within 10,000
    ''' ms. A process that exits first or never responds gives False but is left running.
    ''' </summary>
    Public Function ExecProcessAndLetGo(ByVal FileName As String, Optional ByVal commandline As String = "") As Boolean
        '
        ExitionTimeout = False
        Dim applicationpath As String = Path.GetDirectoryName(FileName)
        Dim myProcess As New Process
        myProcess.StartInfo.WorkingDirectory = applicationpath
        myProcess.StartInfo.FileName = FileName
        myProcess.StartInfo.Arguments = commandline
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        '
        Dim Implementazione As Boolean = myProcess.Start()
        Dim UnaVoltaPartito As Boolean = False
        '
        If Implementazione Then
            Dim myStopwatch As New Stopwatch
            myStopwatch.Start()
            Do
                If Not myProcess.HasExited Then
                    myProcess.Refresh()
                    If myProcess.Responding Then
                        UnaVoltaPartito = True
                        Exit Do
                    End If
                End If
            Loop Until myStopwatch.ElapsedMilliseconds >= 10000L
        End If
        ' And on two Booleans gives the same result as AndAlso here, since both values are already
        ' computed.
        ExecProcessAndLetGo = Implementazione And UnaVoltaPartito
        myProcess.Dispose()
        '
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' [29/03/2023] RITORNA AL CHIAMANTE IL PROCESSO LANCIATO
    ' RITORNA NOTHING IN CASO DI PROBLEMA
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ExecProcessLetGoAndReturnProcess(ByVal FileName As String, Optional ByVal commandline As String = "") As Process
        '
        ExitionTimeout = False
        Dim applicationpath As String = Path.GetDirectoryName(FileName)
        Dim myProcess As New Process
        myProcess.StartInfo.WorkingDirectory = applicationpath
        myProcess.StartInfo.FileName = FileName
        myProcess.StartInfo.Arguments = commandline
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        '
        Dim Implementazione As Boolean = myProcess.Start()
        Dim UnaVoltaPartito As Boolean = False
        '
        If Implementazione Then
            Dim myStopwatch As New Stopwatch
            myStopwatch.Start()
            Do
                If Not myProcess.HasExited Then
                    myProcess.Refresh()
                    If myProcess.Responding Then
                        UnaVoltaPartito = True
                        Exit Do
                    End If
                End If
            Loop Until myStopwatch.ElapsedMilliseconds >= 10000L
            ' A process that did not respond in time is killed and released, so the caller never
            ' receives it. Kill throws InvalidOperationException when the process has already
            ' exited, which is ignored.
            If Not UnaVoltaPartito Then
                Try
                    myProcess.Kill()
                Catch ex As InvalidOperationException
                End Try
                myProcess.Close()
                myProcess.Dispose()
                myProcess = Nothing
            End If
        End If
        ' This also turns a Start that returned False into Nothing.
        If Not (Implementazione And UnaVoltaPartito) Then
            myProcess = Nothing
        End If
        ExecProcessLetGoAndReturnProcess = myProcess
        '
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function ExecProcess(ByVal FileName As String, Optional ByVal commandline As String = "", Optional ByVal WaitForExit As Boolean = False) As Integer
        '
        Dim applicationpath As String = ""
        ' The literal name explorer skips the file check and runs with an empty working directory;
        ' any other missing file returns -1 without starting anything.
        If FileName.ToLower <> "explorer" Then
            If Not File.Exists(FileName) Then
                ExecProcess = -1
                Exit Function
            End If
            applicationpath = Path.GetDirectoryName(FileName)
        End If
        ExitionTimeout = False
        '
        Dim myProcess As New Process
        myProcess.StartInfo.WorkingDirectory = applicationpath
        myProcess.StartInfo.FileName = FileName
        myProcess.StartInfo.Arguments = commandline
        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        '
        Dim Implementazione As Boolean = myProcess.Start()
        ' Results are -1 for a missing file, the child's exit code when waiting, and otherwise 1,
        ' also when Start returns False.
        Dim UnaVoltaPartito As Integer = 1
        '
        If Implementazione Then
            If WaitForExit Then
                ExitionTimeout = False
                ' The handler sets the shared flag. EnableRaisingEvents must be on for Exited to
                ' be raised at all.
                AddHandler myProcess.Exited, AddressOf OnProcessExit
                myProcess.EnableRaisingEvents = True
                ' ExitionTimeout is shared by the whole module, so the process's own exit state is
                ' checked as well.
                Do
                    ' Sleeping 100 ms and pumping messages keeps the calling form responsive while
                    ' the child runs.
                    System.Threading.Thread.Sleep(100)
                    Application.DoEvents()
                Loop Until ExitionTimeout = True OrElse myProcess.HasExited
                ' GOING TO EXIT
                UnaVoltaPartito = myProcess.ExitCode
                ' GOODBYE
                RemoveHandler myProcess.Exited, AddressOf OnProcessExit
                If Not myProcess.HasExited Then
                    myProcess.Kill()
                End If
                myProcess.Close()
            Else
                ' Without waiting, the same 10-second readiness poll as the other launchers runs,
                ' but its outcome does not change the 1 that is returned.
                Dim EndStopper As Long = System.Environment.TickCount
                Do
                    If Not myProcess.HasExited Then
                        myProcess.Refresh()
                        If myProcess.Responding Then
                            Exit Do
                        End If
                    End If
                Loop Until System.Environment.TickCount - EndStopper >= 10000L
            End If
        End If
        myProcess.Dispose()
        ExecProcess = UnaVoltaPartito
        '
    End Function
    '
    Private Sub OnProcessExit(a As Object, b As EventArgs)
        ' Exited is raised on a thread-pool thread; the handler only sets the flag read by the
        ' wait loop in ExecProcess.
        ExitionTimeout = True
    End Sub
    '
    Public Sub CalibrationPasswordNeedsToBeCleared(ByVal DescriptorType As Integer, ByVal Calibration1basedIndex As Integer)
        ' DICE A TUTTE LE RESTANTI MMI CHE LA PASSWORD DI CALIBRAZIONE VA CANCELLATA
        '
        Dim MyProcessId As IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")

        ' Comparing the handle's Int32 value with Nothing compares it with 0, so the message goes
        ' only to a window that was found.
        If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
            ' SEND CALIBRATION PASSWORD CLEARED TO DISPLAYS MMI
            SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If

        '
        MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")

        If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
            ' SEND CALIBRATION PASSWORD CLEARED TO CALIBRATION MMI
            SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If
        '
        MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
        '
        If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
            ' SEND CALIBRATION PASSWORD CLEARED TO MAIN MENU SERVER
            SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_CLEAR_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
        End If
    End Sub
    '
    Public Sub CalibrationPasswordHasChanged(ByVal DescriptorType As LorneNex.SoftwareCategory, ByVal Calibration1basedIndex As Integer, ByVal exception As String)
        ' DICE A TUTTE LE RESTANTI MMI CHE E STATO ASSEGNATO UN NUOVA PASSWORD DI CALIBRAZIONE CRIPTATA
        '
        Dim MyProcessId As IntPtr

        ' The window whose title equals exception is skipped. Any other value, including an empty
        ' string, notifies all four listed titles.
        If exception <> "TELLARODN_DISPLAY_MSG_MANAGER" Then
            MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")

            If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
                ' SEND CALIBRATION PASSWORD CHANGED TO DISPLAYS MMI
                SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
        '
        If exception <> "TELLARODN_CALIBRATION_MSG_MANAGER" Then
            MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")

            If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
                ' SEND CALIBRATION PASSWORD CHANGED TO CALIBRATION MMI
                SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If
        '
        If exception <> "TELLARODN_MAINMENU_MSG_MANAGER" Then
            MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
            '
            If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
                ' SEND CALIBRATION PASSWORD CHANGED TO MAIN MENU SERVER
                SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If


        If exception <> "TELLARODN_ASAP3_MSG_MANAGER" Then
            MyProcessId = GetWindowHandleFromWindowName(Nothing, "TELLARODN_ASAP3_MSG_MANAGER")
            '
            If MyProcessId.ToInt32 <> Nothing Then 'OTHERWISE NULL
                ' SEND CALIBRATION PASSWORD CHANGED TO ASAP3 SERVER
                SuperSendMessage(MyProcessId, LorneNex.WM_ECTDN_NEW_CALIBRATION_PASSWORD, DescriptorType, Calibration1basedIndex)
            End If
        End If

    End Sub
    '
    Public Sub PortaInPrimoPianoLaWindow(ByRef frm As Form)
        frm.BringToFront()
    End Sub
    '
    Private PreviousInstanceMutex As Mutex
    Public Function CheckPreviousInstance() As Boolean
        ' Backslashes are replaced because they are reserved in mutex names. Naming the mutex by
        ' full path means copies of the same program in different folders do not block each other.
        Dim mutexname As String = Application.ExecutablePath.Replace("\", "_")
        Dim mtx As Mutex = New Mutex(initiallyOwned:=False, name:=mutexname)
        ' The module field keeps a reference to the mutex, so ownership lasts beyond this call.
        PreviousInstanceMutex = mtx
        ' if the wait returns true, it was able to signal the mutex, 
        ' meaning no other instance of this application holds the mutex 
        If mtx.WaitOne(1, True) Then
            Return True
        End If
        Return False
    End Function
    '
End Module
