' Builds the main split-panel layout and runs an ASAP3 server session for the selected device.
' StartServer checks authorization, selects and loads the device and its calibrations, then starts
' a BackgroundWorker that either listens on TCP or reads a serial port, depending on
' Asap3Shared.ASAP3CommunicationMode. Both receive loops cut the incoming bytes into messages
' using a two-byte big-endian length and pass each complete message to ParseReceivedCommand. A
' session ends when the parser returns 50, the link drops or cancellation is requested. After each
' message, and again in ResetConnectionState at session end, the module caches are resynchronised
' from the shared Asap3Shared data unless IsRefreshing is set.
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Net.Sockets
Imports Asap3ClassLibrary
Imports Asap3App


Namespace App.Emulation
Partial Module CalibrationLoader

    ''' <summary>
    ''' Set True at the end of StartServer once a worker has been started, and set False by
    ''' StopCommunication. OpenActiveDevice refuses to start a new server while it is True. The
    ''' early exits in StartServer leave it unchanged.
    ''' </summary>
    Public IsBusy As Boolean

    Public ElapsedTicks As Long

    ''' <summary>
    ''' Filled from the first server node's ECTCommObj only when the device macro read in
    ''' StartServer succeeds. Otherwise it keeps the value from an earlier session.
    ''' </summary>
    Private MapSwitchContent As String

    Private MapDcpContent As String

    ''' <summary>
    ''' True while either receive loop is iterating over a connected client or open port. Reset to
    ''' False when that session ends.
    ''' </summary>
    Public IsReceiving As Boolean
    ''' <summary>
    ''' While True, ParseReceivedCommand skips the cache resync, and ResetConnectionState waits for
    ''' it to clear before resyncing.
    ''' </summary>
    Private IsRefreshing As Boolean
    ''' <summary>
    ''' Raised only around the cache resync block in ParseReceivedCommand.
    ''' </summary>
    Private IsUpdateInProgress As Boolean

    ''' <summary>
    ''' Snapshot of Asap3Shared.emulatorLuns. ParseReceivedCommand rebuilds it only when the two
    ''' counts differ, and ResetConnectionState always rebuilds it.
    ''' </summary>
    Private CachedEmulatorLuns As List(Of Asap3EmulatorLUN)

    ''' <summary>
    ''' L'ultimo valore letto della variabile
    ''' </summary>
    Private ChannelEntries As Dictionary(Of String, ChannelEntry)
    ''' <summary>
    ''' Created afresh in StartServer and cleared together with ChannelEntries whenever a new client
    ''' or port session starts.
    ''' </summary>
    Private ChannelEntriesAlt As Dictionary(Of String, ChannelEntry)

    ''' <summary>
    ''' Created in StartServer and cleared in ClearChannelCaches only when CalibrationEnabledFlag is
    ''' 1. Both places check the same flag, so the clear never touches a dictionary that was not
    ''' created.
    ''' </summary>
    Private DeviceEntries As Dictionary(Of String, AsapTreeReading)
    Private DeviceEntriesAlt As Dictionary(Of String, AsapTreeReading)

    Private StartTickCount As Long  ' StartTime in tickCount

    ''' <summary>
    ''' StartServer stops after SelectDevice unless this is non-zero, so no device macro is read and
    ''' no worker is started.
    ''' </summary>
    Public SelectedDeviceCount As Integer
    ''' <summary>
    ''' Passed to Asap3Shared.ParseCommand as its SimulateParameter argument for every received
    ''' message.
    ''' </summary>
    Public IsLoggingEnabled As Boolean

#Region "Threads"

    ''' <summary>
    ''' Runs TcpListenLoop. It is created only when the mode is NetTCP, and StopCommunication
    ''' cancels it in that mode.
    ''' </summary>
    Private PrimaryRefreshWorker As BackgroundWorker
    ''' <summary>
    ''' Runs SerialReadLoop. It is created only when the mode is ComPort, and StopCommunication
    ''' cancels it in that mode.
    ''' </summary>
    Private SecondaryRefreshWorker As BackgroundWorker


#End Region

#Region "Common"


    ''' <summary>
    ''' Nests the four grids: DeviceGrid over ParameterGrid in LeftSplitter, StatusGrid over
    ''' AlarmGrid in RightSplitter, and both splitters inside MainSplitter. MainSplitter is then
    ''' added to MainPanel. Sizes come from MainPanel: Height / 2 and Height / 4 are Double values
    ''' converted to Integer with banker's rounding. For a 601-pixel panel that gives 300.5 → 300
    ''' and 150.25 → 150.
    ''' </summary>
    Public Sub BuildSplitLayout()

        ' The grids are built first because the splitter panels below add these grid instances as
        ' their children.
        BuildVariableGrid(Asap3MainModule.DeviceGrid, True)
        BuildVariableGrid(Asap3MainModule.ParameterGrid, False)
        BuildTreeGrid(Asap3MainModule.StatusGrid, True)
        BuildTreeGrid(Asap3MainModule.AlarmGrid, False)

        ' create the right box
        Asap3MainModule.RightSplitter = New SplitContainer With {.Orientation = Orientation.Horizontal, .Left = 0, .Top = 0, .Width = Asap3MainModule.MainPanel.Width, .Height = Asap3MainModule.MainPanel.Height / 2, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, .SplitterDistance = Asap3MainModule.MainPanel.Height / 4}

        Asap3MainModule.RightSplitter.Panel1.Controls.Add(Asap3MainModule.StatusGrid)
        Asap3MainModule.RightSplitter.Panel2.Controls.Add(Asap3MainModule.AlarmGrid)
        Asap3MainModule.RightSplitter.Visible = True

        ' create the left box
        Asap3MainModule.LeftSplitter = New SplitContainer With {.Orientation = Orientation.Horizontal, .Left = 0, .Top = 0, .Width = Asap3MainModule.MainPanel.Width, .Height = Asap3MainModule.MainPanel.Height / 2, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, .SplitterDistance = Asap3MainModule.MainPanel.Height / 4}

        Asap3MainModule.LeftSplitter.Panel1.Controls.Add(Asap3MainModule.DeviceGrid)
        Asap3MainModule.LeftSplitter.Panel2.Controls.Add(Asap3MainModule.ParameterGrid)
        Asap3MainModule.LeftSplitter.Visible = True

        ' create the main box
        Asap3MainModule.MainSplitter = New SplitContainer With {.Orientation = Orientation.Horizontal, .Left = 0, .Top = 0, .Width = Asap3MainModule.MainPanel.Width, .Height = Asap3MainModule.MainPanel.Height, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right, .SplitterDistance = Asap3MainModule.MainPanel.Height / 2}

        Asap3MainModule.MainSplitter.Panel1.Controls.Add(Asap3MainModule.LeftSplitter)
        Asap3MainModule.MainSplitter.Panel2.Controls.Add(Asap3MainModule.RightSplitter)

        ' The bottom panel, holding RightSplitter with the status and alarm grids, is shown only
        ' when CalibrationEnabledFlag equals exactly 1.
        If Asap3MainModule.CalibrationEnabledFlag = 1 Then
            Asap3MainModule.MainSplitter.Panel2Collapsed = False
        Else
            Asap3MainModule.MainSplitter.Panel2Collapsed = True
        End If

        ' add everything to the main panel
        Asap3MainModule.MainPanel.Controls.Add(Asap3MainModule.MainSplitter)

    End Sub


    Public Sub BuildLayoutWithWaitCursor()

        ' Cursor.Current changes only the cursor shown for the current thread and is put back to
        ' Default as soon as the layout is built.
        Cursor.Current = Cursors.WaitCursor

        BuildSplitLayout()

        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Reads one byte located 11 bytes past FilePosition in a file already opened with a VB file
    ''' number. For example, FilePosition 5 seeks to position 16, and the byte is read only if LOF
    ''' is at least 16. The Byte is widened to an Integer in the range 0 to 255. When the file is
    ''' too short the result is 0, which cannot be told apart from a stored zero byte.
    ''' </summary>
    Public Function ReadFileByte(ByVal FileOwner As Integer, ByVal FilePosition As Integer) As Integer

        Dim FileLetto As Byte
        Dim ValoreLetto As Integer
        FileLetto = 0

        If LOF(FileOwner) >= FilePosition + 11 Then
            Seek(FileOwner, FilePosition + 11)
            FileGet(FileOwner, FileLetto, -1)
            ValoreLetto = FileLetto
            Return (ValoreLetto)
        Else
            Return (FileLetto)
        End If


    End Function

    Public Sub Reset()

        ResetCore()

    End Sub

    Private Sub ResetCore()

    End Sub

    ''' <summary>
    ''' Reads the device id stored by StartServer, trims and upper-cases it, and reduces it to its
    ''' base name. It then resolves the full path, finds the row index in the Devices table and
    ''' takes that row's Description to start the server. Nothing happens if the server is not
    ''' connected, a session is already busy or the index is negative.
    ''' </summary>
    Public Sub OpenActiveDevice()

        If Asap3MainModule.IsServerConnected AndAlso Not IsBusy AndAlso Not IsBusy Then

            Dim DeviceID As String = Asap3MainModule.DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim.ToUpper
            DeviceID = GetDeviceBaseName(DeviceID)

            Dim DeviceDescrition As String
            Dim DeviceFullPath As String = Asap3MainModule.DevicesXml.GetDevice_MAINDEVICEONLY_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceID)

            Dim deviceIndex As Integer = Asap3MainModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(DeviceFullPath)
            If deviceIndex >= 0 Then
                ' at the beginning the deviceIndex should be always found
                DeviceDescrition = CStr(Asap3MainModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("Description"))
                StartServer(My.Forms.Asap3MainForm, DeviceID, DeviceDescrition)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Resolves the id to the device's base-form full path and keeps only the file name without
    ''' extension, so a path ending in "ABC.xml" yields "ABC".
    ''' </summary>
    Public Function GetDeviceBaseName(deviceId As String) As String

        Return Path.GetFileNameWithoutExtension(Asap3MainModule.DevicesXml.GetDevice_Device_FullPath_InBaseForm_FromDeviceIDInAnyForm(deviceId))

    End Function

#Region "ASAP V2 Legacy functions"

    ''' <summary>
    ''' Each call begins with new channel and device dictionaries, an empty LUN cache and a fresh
    ''' start tick. The order of the remaining steps matters: authorization, device selection and
    ''' workspace update must happen before the device macro read and calibration setup.
    ''' LoadSelectedDevice must succeed before the device key is stored, the server name is set and
    ''' the worker is started. Every early exit returns before IsBusy is set.
    ''' </summary>
    Public Sub StartServer(ownerForm As Form, deviceId As String, deviceDescription As String)

        ElapsedTicks = 1000
        IsReceiving = False

        ChannelEntries = New Dictionary(Of String, ChannelEntry)
        ChannelEntriesAlt = New Dictionary(Of String, ChannelEntry)
        If Asap3MainModule.CalibrationEnabledFlag = 1 Then
            DeviceEntries = New Dictionary(Of String, AsapTreeReading)
            DeviceEntriesAlt = New Dictionary(Of String, AsapTreeReading)
        End If
        CachedEmulatorLuns = New List(Of Asap3EmulatorLUN)
        StartTickCount = My.Computer.Clock.TickCount

        ' Authorizations are reloaded here so that IsAuthorized below reflects the current state
        ' rather than an earlier read.
        AuthorizationChecks.AuthorizationReader.ReadAuthorizations(True)

        If Not AuthorizationChecks.AuthorizationReader.IsAuthorized Then
            ' An upper bound of -1 gives an empty array, meaning the failure message receives no
            ' substitution parameters.
            Dim Parametri(-1) As String

            ShowFailureReason(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, Parametri)

            Exit Sub

        End If

        SelectDevice(deviceId, deviceDescription)

        WorkspaceStore.Update()

        If SelectedDeviceCount <> 0 Then

            Dim SetRead As New DataSet
            Dim analys1KWPYesNo As Boolean
            Dim BadAnalys1KWPYesNo As Boolean
            Dim MyIniFlashPath As String = ""
            Dim IdeuseMultiBankMap As Boolean
            Dim ideuseMultiPageMap As Boolean
            Dim devicehaveMapSwitcV2 As Boolean


            ' retrieve deviceId etc
            If Asap3MainModule.DevicesXml.MyRead_DEVICE_MACRO(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.RemoteAgent, Asap3MainModule.DeviceAlterMode,
                SetRead, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(CurrentDevice.FullPathDeviceFileName), devicehaveMapSwitcV2, analys1KWPYesNo, BadAnalys1KWPYesNo, MyIniFlashPath, False, IdeuseMultiBankMap, ideuseMultiPageMap, False, True) Then

                MapSwitchContent = Asap3MainModule.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(SetRead)
                MapDcpContent = Asap3MainModule.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(SetRead)

                ' Element 0 of CurrentDevice.Calibration is never replaced. Each slot from 1 up
                ' gets a new Asap3Calibration before EnableCalibration fills it from SetRead. With
                ' an array of length 1 the loop body does not run.
                For calibrationIndex = 1 To CurrentDevice.Calibration.Length - 1 ' ciclo che si occupa dell'assegnazione delle centraline
                    CurrentDevice.Calibration(calibrationIndex) = New Asap3ClassLibrary.Asap3Calibration
                    EnableCalibration(SetRead, calibrationIndex)
                Next calibrationIndex

            End If

            Dim devIsInTheRightSet As Boolean = False

            ' The failure message depends on devIsInTheRightSet, which LoadSelectedDevice sets:
            ' 501 when it is True and 500 when it is False.
            If Not LoadSelectedDevice(ownerForm, devIsInTheRightSet) Then

                Dim Parametri(-1) As String

                If devIsInTheRightSet Then
                    DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 501, Parametri)
                Else
                    DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 500, Parametri)
                End If

                Exit Sub

            End If

            ' Storing the key here means the next OpenActiveDevice call reopens this device.
            Asap3MainModule.DevicesXml.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(CurrentDevice.DeviceKey)

            ' SETTA POINTSERVERSERVICENAME DEL ASAP3CLASSLIBRARY
            Asap3Shared.SetServerName("ECT", My.Application.Info.Version.ToString())

            ' Only NetTCP and ComPort start a worker. In any other mode no receive loop runs, yet
            ' IsBusy is still set True.
            Select Case Asap3ClassLibrary.Asap3Shared.ASAP3CommunicationMode

                Case Asap3Shared.Transport.NetTCP
                    PrimaryRefreshWorker = New BackgroundWorker
                    AddHandler PrimaryRefreshWorker.DoWork, AddressOf TcpListenLoop
                    AddHandler PrimaryRefreshWorker.RunWorkerCompleted, AddressOf OnPrimaryWorkerCompleted
                    PrimaryRefreshWorker.WorkerReportsProgress = True
                    PrimaryRefreshWorker.WorkerSupportsCancellation = True
                    PrimaryRefreshWorker.RunWorkerAsync()

                Case Asap3Shared.Transport.ComPort
                    SecondaryRefreshWorker = New BackgroundWorker
                    AddHandler SecondaryRefreshWorker.DoWork, AddressOf SerialReadLoop
                    AddHandler SecondaryRefreshWorker.RunWorkerCompleted, AddressOf OnSecondaryWorkerCompleted
                    SecondaryRefreshWorker.WorkerReportsProgress = True
                    SecondaryRefreshWorker.WorkerSupportsCancellation = True
                    SecondaryRefreshWorker.RunWorkerAsync()

            End Select

            IsBusy = True

        End If 'se dispositivo è selezionato

    End Sub

    ''' <summary>
    ''' Per fermare la ricezione da parte del server
    ''' </summary>
    Public Sub StopCommunication()

        ' CancelAsync only requests a stop. The worker loop sees CancellationPending on its next
        ' iteration and runs ResetConnectionState itself. ResetConnectionState is called directly
        ' only when no worker was ever created for this mode.
        If Asap3ClassLibrary.Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.NetTCP Then
            If Not PrimaryRefreshWorker Is Nothing Then
                PrimaryRefreshWorker.CancelAsync()
            Else
                ResetConnectionState()
            End If
        ElseIf Asap3ClassLibrary.Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.ComPort Then
            If Not SecondaryRefreshWorker Is Nothing Then
                SecondaryRefreshWorker.CancelAsync()
            Else
                ResetConnectionState()
            End If
        End If

        ' This fixed pause does not wait for the worker to finish. IsBusy is cleared after 200 ms
        ' whether or not the loop has exited.
        Thread.Sleep(200)

        IsBusy = False

    End Sub

    ''' <summary>
    ''' Gestione del Server
    ''' </summary>
    Private Sub TcpListenLoop(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Listens on every local address at Asap3MainModule.TcpPort and polls every 5 ms for a
        ' pending client. Clients are served one at a time: the accepted socket is stored in the
        ' shared Asap3Shared.TCPclient and read until it disconnects, the parser returns 50 or
        ' cancellation is requested. The next pending client is accepted only after that.
        Dim bgw As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim TCPserverListener As TcpListener = Nothing

        Try

            Dim DumpPort As Integer = Asap3MainModule.TcpPort
            TCPserverListener = New TcpListener(System.Net.IPAddress.Any, DumpPort)
            TCPserverListener.Start()

            Dim exitLoop As Boolean = False

            Do

                ' Note that according to the documentation even the do nothing
                ' loop is not enough to keep a backgroundworker responsive.
                ' See here for more info: https://msdn.microsoft.com/en-us/library/system.componentmodel.backgroundworker.aspx

                If bgw.CancellationPending Then
                    Exit Do
                End If

                System.Threading.Thread.Sleep(5) ' remove high CPU usage
                PollConnectionState()

                ' Pending is non-blocking, so the outer loop keeps checking CancellationPending
                ' even when no client connects.
                If TCPserverListener.Pending() Then

                    Dim MyLogFile As New List(Of String)

                    ' cancella tutto
                    ClearChannelCaches()

                    Asap3ClassLibrary.Asap3Shared.TCPclient = TCPserverListener.AcceptSocket()

                    Dim Ricezione_Sbob As Byte()
                    ReDim Ricezione_Sbob(255)
                    Dim TotalBuffer() As Byte
                    ReDim TotalBuffer(65534)

                    Dim receivedBytes As Integer = 0

                    OpenAsapLogFile()

                    Try

                    While Asap3ClassLibrary.Asap3Shared.SocketConnected(Asap3ClassLibrary.Asap3Shared.TCPclient)

                        IsReceiving = True

                        If bgw.CancellationPending Then
                            Exit While
                        End If

                        ' ricezione del messaggio
                        Dim byteArrayLenght As Integer = 0
                        ' Available is the number of bytes readable without blocking. Receive is
                        ' capped so it never writes past the 65535-byte buffer.
                        Dim LenghtOfPieceMessage As Integer = Asap3ClassLibrary.Asap3Shared.TCPclient.Available

                        If LenghtOfPieceMessage > 0 Then
                            byteArrayLenght = Asap3ClassLibrary.Asap3Shared.TCPclient.Receive(TotalBuffer, receivedBytes, Math.Min(LenghtOfPieceMessage, TotalBuffer.Length - receivedBytes), Net.Sockets.SocketFlags.None)
                            receivedBytes += byteArrayLenght
                        Else
                            PollConnectionState()
                        End If


                        ' EXTRACT ALL MESSAGE THAT ARRIVE AND PRECESS IN ORDER By CommandID
                        If receivedBytes >= 6 Then


                            ' Facciamo l'extract della lunghezza del messaggio riconosciuto 
                            ' Se i bytes ricevuti sono maggiori della lunghezza del messaggio 
                            ' Allora è arrivato tutto senno deve ricevere nuovi messaggi
                            ' 1 prendere lunghezza messaggio
                            Dim MessageLenght_in_byteArray As Byte()
                            ReDim MessageLenght_in_byteArray(1)
                            Array.Copy(TotalBuffer, 0, MessageLenght_in_byteArray, 0, 2)
                            ' The first two bytes hold the length big-endian. They are reversed
                            ' because BitConverter reads in host order, little-endian on common
                            ' hardware. For example, 00 0A becomes 10.
                            Array.Reverse(MessageLenght_in_byteArray, 0, 2)
                            Dim MessageLenght As Short = BitConverter.ToInt16(MessageLenght_in_byteArray, 0)

                            ' A zero length, or a negative one (first byte 0x80 or higher, read as
                            ' a negative Short), ends the session instead of waiting for more
                            ' bytes.
                            If MessageLenght <= 0 Then Exit While

                            ' The length counts the whole frame from byte 0. For example, with
                            ' length 10 and 14 bytes received, bytes 0 to 9 form the message and
                            ' bytes 10 to 13 are the start of the next one. When length exceeds
                            ' the bytes received, the loop reads more.
                            If MessageLenght <= receivedBytes Then

                                ' copio l'ultimo pezzo di messaggio
                                Dim LastTotalBuffer() As Byte
                                ' When exactly one full message is held, the upper bound is -1 and
                                ' the leftover array is empty.
                                ReDim LastTotalBuffer(receivedBytes - MessageLenght - 1)
                                If LastTotalBuffer.Length > 0 Then
                                    Array.Copy(TotalBuffer, MessageLenght, LastTotalBuffer, 0, LastTotalBuffer.Length)
                                End If

                                ' Shrinking the buffer to exactly MessageLenght bytes ensures the
                                ' parser sees only the current message.
                                ReDim Preserve TotalBuffer(MessageLenght - 1)
                                If ParseReceivedCommand(TotalBuffer, MyLogFile) = 50 Then Exit While ' messaggio folare 02

                                ' Growing the buffer back to 65535 bytes keeps the first bytes and
                                ' zero-fills the rest. The leftover bytes then overwrite the
                                ' front, and receivedBytes is set to their count.
                                ReDim Preserve TotalBuffer(65534)
                                receivedBytes = 0

                                If LastTotalBuffer.Length > 0 Then
                                    Array.Copy(LastTotalBuffer, 0, TotalBuffer, 0, LastTotalBuffer.Length)
                                    receivedBytes = LastTotalBuffer.Length
                                End If

                            End If ' fine sembra ci siano messaggi sbagliati

                        End If 'fine sono arrivati 6 o più bytes

                    End While 'fine while socket è connesso

                    Catch ex As System.Net.Sockets.SocketException

                        GallaNor.CommonModuleAC.SuperDebugPrint("SocketException: " + ex.Message)

                    Finally

                    ' Runs however the client session ends, whether by disconnect, cancellation, a
                    ' parse result of 50 or a SocketException. It clears the flag, writes the log
                    ' footer, resyncs against cleared data and closes the client socket.
                    IsReceiving = False
                    LogEndOfSession(MyLogFile)
                    ResetConnectionState()

                    Asap3ClassLibrary.Asap3Shared.TCPclient.Close()

                    End Try

                End If

            Loop While Not exitLoop

            ' Exiting and and closing the connection.

        Catch ex As System.Net.Sockets.SocketException

            GallaNor.CommonModuleAC.SuperDebugPrint("SocketException: " + ex.Message)

        Finally

            TCPserverListener.Stop()

        End Try

        ' Runs after the listener stops, so the caches are resynced once more with the shared data
        ' cleared.
        ResetConnectionState()

    End Sub

    ''' <summary>
    ''' Da usare per la ricezione dalla porta seriale
    ''' </summary>
    Private Sub SerialReadLoop(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Opens the configured COM port at 8 data bits, no parity and one stop bit, then reads and
        ' frames messages exactly as the TCP loop does. The port is always closed in Finally and
        ' the shared reference is cleared afterwards.
        Dim bgw As BackgroundWorker = CType(sender, BackgroundWorker)

        Asap3ClassLibrary.Asap3Shared.Asap3SerialPort = New IO.Ports.SerialPort

        Try

            With Asap3ClassLibrary.Asap3Shared.Asap3SerialPort
                ' SerialPortAddress is zero-based, so 0 gives "COM1". Str puts a leading space
                ' before positive numbers, which Trim removes.
                .PortName = "COM" & Trim(Str(Asap3MainModule.SerialPortAddress + 1))
                ' GetBaudRate turns the stored baud-rate index into the rate the port is opened
                ' at.
                .BaudRate = GetBaudRate(CShort(Asap3MainModule.SerialBaudRateIndex))
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
                ' A 1 ms read timeout keeps a Read from stalling the loop. Read is only called
                ' when BytesToRead is non-zero anyway.
                .ReadTimeout = 1
                .WriteTimeout = 500
                .Open()

                If Asap3ClassLibrary.Asap3Shared.Asap3SerialPort.IsOpen Then

                    Dim MyLogFile As New List(Of String)

                    ' The caches are cleared once per port session, before any message is parsed.
                    ClearChannelCaches()

                    Dim Ricezione_Sbob As Byte()
                    ReDim Ricezione_Sbob(255)
                    Dim TotalBuffer() As Byte
                    ReDim TotalBuffer(65534)

                    Dim receivedBytes As Integer = 0

                    OpenAsapLogFile()

                    ' until the end of quiting the server
                    ' while port is open
                    While Asap3ClassLibrary.Asap3Shared.Asap3SerialPort.IsOpen

                        IsReceiving = True

                        If bgw.CancellationPending Then Exit While

                        ' ricezione del messaggio
                        Dim byteArrayLenght As Integer = 0
                        ' BytesToRead is what the driver already holds. The read is capped at the
                        ' free space left in the 65535-byte buffer.
                        Dim LenghtOfPieceMessage As Integer = Asap3ClassLibrary.Asap3Shared.Asap3SerialPort.BytesToRead

                        If LenghtOfPieceMessage > 0 Then
                            byteArrayLenght = Asap3ClassLibrary.Asap3Shared.Asap3SerialPort.Read(TotalBuffer, receivedBytes, Math.Min(LenghtOfPieceMessage, TotalBuffer.Length - receivedBytes))
                            receivedBytes += byteArrayLenght
                        Else
                            PollConnectionState()
                        End If

                        ' EXTRACT ALL MESSAGE THAT ARRIVE AND PRECESS IN ORDER By CommandID
                        If receivedBytes >= 6 Then

                            ' Facciamo l'extract della lunghezza del messaggio riconosciuto 
                            ' Se i bytes ricevuti sono maggiori della lunghezza del messaggio 
                            ' Allora è arrivato tutto senno deve ricevere nuovi messaggi
                            ' 1 prendere lunghezza messaggio
                            Dim MessageLenght_in_byteArray As Byte()
                            ReDim MessageLenght_in_byteArray(1)
                            Array.Copy(TotalBuffer, 0, MessageLenght_in_byteArray, 0, 2)
                            Array.Reverse(MessageLenght_in_byteArray, 0, 2)
                            ' The big-endian length is decoded the same way as in TcpListenLoop,
                            ' so 00 0A means a 10-byte frame.
                            Dim MessageLenght As Short = BitConverter.ToInt16(MessageLenght_in_byteArray, 0)

                            If MessageLenght <= 0 Then Exit While

                            If MessageLenght <= receivedBytes Then

                                ' Only the current message is handed to the parser. Bytes past it
                                ' are kept and put back at offset 0 once the buffer is regrown.
                                Dim LastTotalBuffer() As Byte
                                ReDim LastTotalBuffer(receivedBytes - MessageLenght - 1)
                                If LastTotalBuffer.Length > 0 Then
                                    Array.Copy(TotalBuffer, MessageLenght, LastTotalBuffer, 0, LastTotalBuffer.Length)
                                End If
                                ' The buffer is cut to the current message only. The leftover
                                ' bytes saved just above are restored after a successful parse.
                                ReDim Preserve TotalBuffer(MessageLenght - 1)

                                ' gestione dei messaggi

                                If ParseReceivedCommand(TotalBuffer, MyLogFile) = 50 Then

                                    Exit While ' messaggio folare 02

                                Else

                                    ' The buffer is regrown only when the session continues. A
                                    ' result of 50 leaves the loop without restoring leftover
                                    ' bytes.
                                    ReDim Preserve TotalBuffer(65534)
                                    receivedBytes = 0

                                    If LastTotalBuffer.Length > 0 Then
                                        Array.Copy(LastTotalBuffer, 0, TotalBuffer, 0, LastTotalBuffer.Length)
                                        receivedBytes = LastTotalBuffer.Length
                                    End If

                                End If

                            End If

                        End If 'se è arrivato il messaggio minimo

                    End While

                    ' not receiving anymore
                    IsReceiving = False
                    LogEndOfSession(MyLogFile)
                    ' Cleared state is pushed to the caches and windows before the port is closed
                    ' in Finally.
                    ResetConnectionState()

                End If 'is Open

            End With

        Catch ex As Net.Sockets.SocketException

            ' Socket, I/O and access errors are caught here. Any other exception reaches
            ' RunWorkerCompleted after the port is closed in Finally.
            GallaNor.CommonModuleAC.SuperDebugPrint(String.Format("COM ERROR : {0}", ex.Message))

        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException

            GallaNor.CommonModuleAC.SuperDebugPrint(String.Format("COM ERROR : {0}", ex.Message))


        Finally

            Try
                Asap3ClassLibrary.Asap3Shared.Asap3SerialPort.Close()

            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End Try

        ' Cleared after closing so that the next SerialReadLoop creates a new SerialPort rather
        ' than reusing this one.
        Asap3ClassLibrary.Asap3Shared.Asap3SerialPort = Nothing

        ResetConnectionState()

    End Sub

    ''' <summary>
    ''' Clear all variables and Buffers
    ''' </summary>
    Private Sub ClearChannelCaches()

        ' The calibration dictionaries are cleared only under the same flag that StartServer used
        ' to create them.
        ChannelEntries.Clear()
        ChannelEntriesAlt.Clear()
        If Asap3MainModule.CalibrationEnabledFlag = 1 Then
            DeviceEntries.Clear()
            DeviceEntriesAlt.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Gestione Buffer ricezione 
    ''' </summary>
    Private Function ParseReceivedCommand(ByVal messageBuffer As Byte(), ByRef MyLogFile As List(Of String)) As Short

        ' Parses one framed message with the shared parser, flushes its log lines and then resyncs
        ' the caches. The return value is ParseResult as it stands after the ParseCommand call,
        ' and both receive loops end the session when it equals 50.
        Dim ParseResult As Short = 0
        Dim SimulateParameter As Boolean = IsLoggingEnabled

        Asap3ClassLibrary.Asap3Shared.ParseCommand(CurrentDevice, messageBuffer, ParseResult, MyLogFile, AuthorizationChecks.AuthorizationReader.IsFeatureTwoEnabled, SimulateParameter)

        ' Log lines are flushed after every message, so the file is written as messages arrive
        ' rather than only at session end.
        FlushLogLines(MyLogFile)

        If Not IsRefreshing Then

            IsUpdateInProgress = True

            ' IsRefreshing is checked again after IsUpdateInProgress is raised. A refresh that
            ' starts between the two checks is only logged, and the resync is skipped for this
            ' message.
            If IsRefreshing Then
                GallaNor.CommonModuleAC.SuperDebugPrint("still refeshing?")
            Else

                ' Only the counts are compared. A list of the same length with different items is
                ' not recopied here.
                If Asap3ClassLibrary.Asap3Shared.emulatorLuns.Count <> CachedEmulatorLuns.Count Then
                    CopyEmulatorLuns()
                End If

                ' Channel values are refreshed before SyncWriteChannels runs. Calibration syncs
                ' follow only when CalibrationEnabledFlag is 1.
                RefreshChannelEntries()
                SyncWriteChannels()

                If Asap3MainModule.CalibrationEnabledFlag = 1 Then
                    SyncLoopReadingCalibrations()
                    SyncWriteCalibrations()
                End If


            End If

            IsUpdateInProgress = False

        End If

        Return ParseResult

    End Function

    Private Sub LogEndOfSession(ByRef MyLogFile As List(Of String))

        ' i write the end of log file

        Asap3ClassLibrary.Asap3Shared.SuperDebugPrintAndLog("End of log file", MyLogFile)
        FlushLogLines(MyLogFile)
        CloseAsapLogFile()

    End Sub

    ''' <summary>
    ''' Called at the end of every session and by StopCommunication when no worker exists. It clears
    ''' the shared ASAP3 data first, spins until IsRefreshing is False, then runs the same resync
    ''' sequence as ParseReceivedCommand. Finally it refreshes the windows so they show the cleared
    ''' state.
    ''' </summary>
    Private Sub ResetConnectionState()

        Asap3ClassLibrary.Asap3Shared.ClearAllData()

        ' now the asap V3 data are cleared
        ' i wait that the last refresh is done
        Do

        Loop While IsRefreshing

        ' Unlike ParseReceivedCommand, the LUN cache is rebuilt here unconditionally.
        CopyEmulatorLuns()
        RefreshChannelEntries()
        SyncWriteChannels()

        If Asap3MainModule.CalibrationEnabledFlag = 1 Then

            SyncLoopReadingCalibrations()
            SyncWriteCalibrations()

        End If

        RefreshAsapWindows()

    End Sub

    ''' <summary>
    ''' Copy Emulation LUN, Add ASapChannel
    ''' </summary>
    Private Sub CopyEmulatorLuns()

        ' The cache is rebuilt item by item in the same order, so afterwards its count matches
        ' emulatorLuns.
        CachedEmulatorLuns.Clear()

        For i As Integer = 0 To Asap3ClassLibrary.Asap3Shared.emulatorLuns.Count - 1
            CachedEmulatorLuns.Add(Asap3ClassLibrary.Asap3Shared.emulatorLuns(i))
        Next

    End Sub

    ''' <summary>
    ''' Assigns the last value of every variable
    ''' </summary>
    Private Sub RefreshChannelEntries()


        ' change the number of element if the are two many
        If ChannelEntries.Values.Count > Asap3ClassLibrary.Asap3Shared.LoopReadingAsapChannels.Count Then
            ' Entries are otherwise only added or updated, never removed one by one. For example,
            ' with cached A, B, C and channels A, B, D, the entry D is added to make four entries.
            ' On the next call 4 > 3, so the dictionary is cleared and rebuilt with A, B, D.
            ChannelEntries.Clear()
        End If

        For i As Integer = 0 To Asap3ClassLibrary.Asap3Shared.LoopReadingAsapChannels.Count - 1

            Dim MyAsapChannel As Asap3ClassLibrary.Asap3Shared.AsapChannelType = Asap3ClassLibrary.Asap3Shared.LoopReadingAsapChannels(i)

            ' the variable with this name has not been added
            If Not ChannelEntries.ContainsKey(MyAsapChannel.channelname) Then

                Dim NewElem As ChannelEntry

                ' ChannelEntry is a value type, since its fields are set without New. NewElem is a
                ' fresh copy that only reaches the dictionary through Add.
                NewElem.State = ChannelState.None

                ' i account the read write time of the last reading of the variable
                ' because this is the ASAP3 way to get variable
                NewElem.LastUpdated = MyAsapChannel.readWriteTime
                NewElem.Value = MyAsapChannel.value
                NewElem.IsActive = MyAsapChannel.validValue
                ' StatusCode holds the channel's emulator LUN, not a status value from the parser.
                NewElem.StatusCode = MyAsapChannel.emulatorLUN

                ' copy the channel in case the name of the channel is in the dictionary
                ' if not something goes wrong
                If CurrentDevice.channelsDictionary.ContainsKey(MyAsapChannel.channelname) Then
                    ' The channel definition is copied from CurrentDevice.channelsDictionary only
                    ' when the entry is first created. Later updates refresh only the value, time,
                    ' validity and LUN.
                    NewElem.Channel = New Asap3ClassLibrary.Asap3Channel(CurrentDevice.channelsDictionary(MyAsapChannel.channelname).AsapName, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).Unit, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).Address, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).Size, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).NByteSingleValue, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).IsSigned, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).IsFloat, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).Scaling,
                                                                    CurrentDevice.channelsDictionary(MyAsapChannel.channelname).MinimunValue, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).MaximunValue, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).MinimumIncrement, CurrentDevice.channelsDictionary(MyAsapChannel.channelname).Format)
                Else
                    ' For an unknown name, a placeholder channel is made: the name with " ???"
                    ' appended, no unit, address 0, a default ScaleConverter and the format "0.#".
                    NewElem.Channel = New Asap3ClassLibrary.Asap3Channel(MyAsapChannel.channelname & " ???", "", 0UL, 0, 0, False, False, New GallaNor.ScaleConverter, 0.0F, 0.0F, 0.0F, "0.#")
                End If

                ChannelEntries.Add(MyAsapChannel.channelname, NewElem)

            Else

                ' find the element and let's update it !!!!!
                Dim OldElem As ChannelEntry = ChannelEntries(MyAsapChannel.channelname)

                OldElem.Value = MyAsapChannel.value

                ' i account the read write time of the last reading of the variable
                ' because this is the ASAP3 way to get variable
                OldElem.LastUpdated = MyAsapChannel.readWriteTime

                OldElem.IsActive = MyAsapChannel.validValue
                OldElem.StatusCode = MyAsapChannel.emulatorLUN

                ChannelEntries(MyAsapChannel.channelname) = OldElem

            End If


        Next


    End Sub

#End Region

#End Region

End Module
End Namespace
