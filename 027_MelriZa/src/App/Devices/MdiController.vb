Imports AppState
Imports MelriZa

Namespace App.Devices
''' <summary>
''' The program's shared state: the main window, the communication server nodes, the device
''' database and remoting objects, the language tables and the flags the windows and dialogs
''' exchange.
''' </summary>
Module MdiController

#Region "Services"
    ''' <summary>Communication server nodes; index 0 is the one the displays use.</summary>
    Public ServerNodes As List(Of VallaLin.IxraDex)
    ''' <summary>The device database (XML devices) read through the database service.</summary>
    Public DeviceXmlStore As ECTDbClassLibrary.JalvaNo
    Public RemoteDeviceStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Public RemoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Public RemoteAgentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    Public RemoteAgent As Remotable32AgentInterface.IRemotable32AgentInterface
    Public DeviceScanner As TalvaLor.ECTScanForDevice
    Public CalibrationEditor As TalvaLor.CalibrationModifier
    Public CurrentAlterDeviceMode As LandaVik.LorneNex.AlterDeviceEnum = LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice
    Public AboutDialog As IxneLor.AboutBox
    Public AppSettings As LandaVik.ECTGPSettings
    Public AlarmManager As AlarmClass
#End Region

#Region "Windows"
    Private _activeChildForm As Form
    ''' <summary>The main window; set when the main window registers itself as ActiveChildForm.</summary>
    Public MdiForm As frmMDI
    ''' <summary>The owner of the next dialog. The main window registers itself here when it is created.</summary>
    Public Property ActiveChildForm As Form
        Get
            Return _activeChildForm
        End Get
        Set(value As Form)
            _activeChildForm = value
            If TypeOf value Is frmMDI Then MdiForm = CType(value, frmMDI)
        End Set
    End Property
    ''' <summary>The child form of each display window, by window index.</summary>
    Public MessageArguments As Form()
    Public PropertiesForm As FrmProperties
    Public DrawingSurface As Graphics
    ''' <summary>Grid steps (window units) of a new control's place.</summary>
    Public DefaultPageRows As Integer = 10
    Public DefaultColumnCount As Integer = 10
    Private ReadOnly PageNames As New List(Of String)
#End Region

#Region "Language"
    ''' <summary>The program's texts (forms, messages) and the common ones.</summary>
    Public LanguageDataSet As DataSet
    Public MenuDataSet As DataSet
#End Region

#Region "Flags"
    Public IsRemoteSessionOpen As Boolean
    Public IsDialogOpen As Boolean
    Public IsModalDialogOpen As Boolean
    Public IsModalSelectionActive As Boolean
    Public IsRecordingActive As Boolean
    Public IsSearchingLinkedDevices As Boolean
    Public IsShuttingDown As Boolean
    Public IsLoggingEnabled As Boolean
    ''' <summary>The fixed area is on (/FIXEDAREA).</summary>
    Public IsTransferBusy As Boolean
    Public Is3DChartVertical As Boolean
    Public OpenDeviceChannelOnce As Boolean
    Public Runningonmainthread As Boolean
    Public Azzera_Dialogs As Boolean
    Public CanRaiseErrorMSG As Boolean = True
    Public SagomaWinpost As Boolean
    Public SuperMonitorMode As Boolean
    Public TcpLaunched As Boolean
    Public Timer1 As Boolean
    Public TscIsActive As Boolean
    Public IsCommonDialogShown As Boolean
    Public WritePermission As Boolean
    Public AutoSaveEnabled As Boolean = True
    ''' <summary>Display files are kept as XML (.WDBX) rather than text tables (.WDB).</summary>
    Public ManageDisplayInXml As Boolean = True
    Public CurrentDeviceName As String = ""
    Public PendingMessage As String = ""
    ''' <summary>Environment.TickCount of the last connect and of the last poll with every channel working.</summary>
    Public ElapsedTicks As Integer
    Public UptimeStopwatch As New Stopwatch
#End Region

#Region "Sampling rate"
    Private ReadOnly Samples As New Queue(Of Double)
    ''' <summary>Average of the last 10 sampling rates recorded.</summary>
    Public AverageSampleValue As Double

    Public Sub RecordSampleValue(ByVal value As Double)
        If Double.IsInfinity(value) OrElse Double.IsNaN(value) Then Exit Sub
        Samples.Enqueue(value)
        If Samples.Count > 10 Then Samples.Dequeue()
        AverageSampleValue = Samples.Average()
    End Sub
#End Region

    ''' <summary>True within a second of the uptime stopwatch's start (after an imported workspace), when a new command is refused.</summary>
    Public Function IsStopwatchRecent() As Boolean
        Return UptimeStopwatch.IsRunning AndAlso UptimeStopwatch.ElapsedMilliseconds < 1000
    End Function

    ''' <summary>
    ''' A text of the program's language table (section, key), in the selected language, with
    ''' {0}.. replaced by args; looked up in the common table when the program's has none.
    ''' </summary>
    Public Function GetLocalizedText(ByVal section As String, ByVal key As String, Optional ByVal args() As String = Nothing) As String
        Dim found As Boolean
        Dim text As String = GallaNor.EvneZa.GetMenuItem(LanguageDataSet, section, DisplayState.TitleText, key, "", args, found)
        If Not found Then text = GallaNor.EvneZa.GetMenuItem(MenuDataSet, section, DisplayState.TitleText, key, "", args, found)
        Return LandaVik.StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(text)
    End Function

    ''' <summary>
    ''' Selects language n (0 Italian, 1 English, ...): reloads the program's and the common text
    ''' tables and the main window's texts.
    ''' </summary>
    Public Sub ChangeLanguage(ByVal language As Integer)
        DisplayState.LanguageIndex = language
        DisplayState.TitleText = "L" & Trim(Str(language))
        ' the device tables' name column in that language (the channel dialog's group tree)
        DisplayState.FooterText = "VarNameL" & Trim(Str(language))
        LanguageDataSet = New DataSet
        MenuDataSet = New DataSet
        GallaNor.EvneZa.CaricaFileMenu("ECTDisplays", LanguageDataSet)
        GallaNor.EvneZa.CaricaFileMenu("ECTCommon", MenuDataSet)
        If MdiForm IsNot Nothing Then
            IxneLor.FormAndControlModule.Carico_lingua_form(LanguageDataSet, DisplayState.TitleText, MdiForm, MdiForm.Name, False)
        End If
    End Sub

    ''' <summary>The text shown under a control for a communication error (DisplayErrorReason).</summary>
    Public Function DisplayErrorReasonText(ByVal reason As Integer) As String
        Return GetLocalizedText("frmWinEditor", "DISPLAYERRORREASON_" & reason.ToString())
    End Function

    ''' <summary>Server state on the line button: 1 connected, 2 and 3 connecting, 4 disconnected.</summary>
    Public Sub UpdateCommunicationStatus(ByVal state As Integer)
        If MdiForm Is Nothing Then Exit Sub
        Select Case state
            Case 1
                MdiForm.CommunicationLine.Image = My.Resources.i16c_semaforoverde16_16
            Case 2, 3
                MdiForm.CommunicationLine.Image = My.Resources.i16c_semaforogiallo16_16
            Case Else
                MdiForm.CommunicationLine.Image = My.Resources.i16c_semafororosso16_161
        End Select
    End Sub

    ''' <summary>Shows the server's address in the status bar while connected.</summary>
    Public Sub UpdateServerIpLabel()
        If MdiForm Is Nothing Then Exit Sub
        If ServerNodes IsNot Nothing AndAlso ServerNodes.Count > 0 AndAlso ServerNodes(0).Connected Then
            Dim ip As String = "IP: " & Trim(ServerNodes(0).ECTCommObj.Server_IP)
            If MdiForm.SBL_IP.Text <> ip Then MdiForm.SBL_IP.Text = ip
            If Not MdiForm.SBL_IP.Visible Then MdiForm.SBL_IP.Visible = True
            UpdateCommunicationStatus(1)
        Else
            If MdiForm.SBL_IP.Visible Then MdiForm.SBL_IP.Visible = False
        End If
    End Sub

    Public Sub ShowStatusMessage(ByVal text As String)
        If MdiForm Is Nothing Then Exit Sub
        MdiForm.SBL_Message.Text = text
        MdiForm.SBL_Message.Visible = text <> ""
    End Sub

    Public Sub HideStatusMessage()
        If MdiForm Is Nothing Then Exit Sub
        MdiForm.SBL_Message.Text = ""
        MdiForm.SBL_Message.Visible = False
    End Sub

    ''' <summary>The title of the first control of a window that is read from the device.</summary>
    Public Function GetFirstUpdatableTitle(ByVal windowIndex As Integer) As String
        If DisplayState.ControlCache.ContainsKey(windowIndex) Then
            For Each c As VallaLin.CtrlWinClass In DisplayState.ControlCache(windowIndex).Values
                If c.CtrlAggiornabile Then Return c.CustomTitle
            Next
        End If
        Return ""
    End Function

    ''' <summary>A new page: its name is kept and it gets its container of docked windows.</summary>
    Public Sub RegisterPage(ByVal pageName As String)
        If Not PageNames.Contains(pageName) Then PageNames.Add(pageName)
        AddPageContainer(pageName)
    End Sub

    ''' <summary>Creates the container of a page's docked windows unless the page has one.</summary>
    Public Sub AddPageContainer(ByVal pageName As String)
        For Each t As UserControlTabContainer In DisplayState.TabContainers
            If t.PageKey = pageName Then Exit Sub
        Next
        Dim container As New UserControlTabContainer(pageName) With {.Visible = False}
        DisplayState.TabContainers.Add(container)
        If MdiForm IsNot Nothing Then MdiForm.Controls.Add(container)
        If DisplayState.ActiveTabContainer Is Nothing Then DisplayState.ActiveTabContainer = container
    End Sub

    ''' <summary>The window list menu: one item per open display window, which activates it.</summary>
    Public Sub UpdateWindowMenus()
        If MdiForm Is Nothing Then Exit Sub
        Dim menu As ToolStripDropDownButton = MdiForm.WindowListMenu
        Dim fixedItems As Integer = menu.DropDownItems.IndexOf(MdiForm.space22) + 1
        Do While menu.DropDownItems.Count > fixedItems
            menu.DropDownItems.RemoveAt(menu.DropDownItems.Count - 1)
        Loop
        If DisplayState.FormStates Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i) IsNot Nothing AndAlso DisplayState.FormStates(i).Loaded Then
                Dim index As Integer = i
                menu.DropDownItems.Add(DisplayState.DisplayForms(i).Title, Nothing, Sub() DisplayState.DisplayForms(index).Activate())
            End If
        Next
    End Sub

    ''' <summary>Shows the commands that need an open display window.</summary>
    Public Sub RefreshCommandBar()
        If MdiForm Is Nothing Then Exit Sub
        Dim anyLoaded As Boolean = False
        If DisplayState.FormStates IsNot Nothing Then
            For Each s As DisplayFormStateClass In DisplayState.FormStates
                If s IsNot Nothing AndAlso s.Loaded Then anyLoaded = True : Exit For
            Next
        End If
        MdiForm.WindowListMenu.Enabled = anyLoaded
    End Sub

    ''' <summary>Redraws every loaded window after a change of the calibration editor's settings.</summary>
    Public Sub LoadEditorSettings()
        RefreshCalibrationControls()
    End Sub

    Public Sub ApplyCalibrationColors()
        RefreshCalibrationControls()
    End Sub

    Public Sub VerifyCalibrationBp()
        RefreshCalibrationControls()
    End Sub

    Public Sub RefreshCalibrationControls()
        If DisplayState.FormStates Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(DisplayState.FormStates)
            If DisplayState.FormStates(i) IsNot Nothing AndAlso DisplayState.FormStates(i).Loaded Then
                DisplayState.DisplayForms(i).RefreshVisibleContent(True)
            End If
        Next
    End Sub

    ''' <summary>The device list of the device database; until the loader sets it, the store's own table.</summary>
    Private _deviceTable As DataTable
    Public Property DeviceTable As DataTable
        Get
            If _deviceTable Is Nothing Then Return DeviceXmlStore.deviceListDataSet.Tables(0)
            Return _deviceTable
        End Get
        Set(ByVal value As DataTable)
            _deviceTable = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the activation of this installation (LicenseModule): the code kept for it must match
    ''' the installation's key; until it does, the program stays unauthorized.
    ''' </summary>
    Public Sub VerifyLicense()
        MelriZa.Licensing.LicenseModule.ResetActivationCode()
        MelriZa.Licensing.LicenseModule.IsAuthorized = False
        If MelriZa.Licensing.LicenseModule.ECTAlphaPassword <> "" AndAlso MelriZa.Licensing.LicenseModule.IsActivationCodeValid(MelriZa.Licensing.LicenseModule.ECTAlphaPassword) Then
            MelriZa.Licensing.LicenseModule.GrantAccess()
        End If
    End Sub

End Module
End Namespace
