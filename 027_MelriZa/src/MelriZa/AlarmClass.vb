' Compiled only when the netDVR46 symbol is not defined, this class watches a calculated boolean
' channel and sends email about its state. The constructor sets defaults, loads them from the
' "Alarm" registry subkey through ReadAlarmSettings, validates them in SetAlarmEnable and gives
' the loaded Condition to alarmTrigger. StartAlarmMode sets AlarmCheckIsRunning only when that
' validation passed; StopAlarmMode clears it and resets the stored timestamps to
' DateTime.MinValue. CheckIfAMessageIsToBeSent evaluates the trigger and sends either an alarm
' mail, optionally with a JPEG screenshot, or a periodic monitoring mail, each throttled by its
' own interval. SaveAlarmSettings writes the same registry keys back.
#If Not netDVR46 Then
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports LandaVik
Imports App.Devices
Imports AppState
Imports DisplayLogging
Imports StreamCopy
Namespace MelriZa
Public Class AlarmClass
    ''' <summary>
    ''' Receives _Condition through SetFormula once, in the constructor; the Condition setter does
    ''' not pass new text on to it.
    ''' </summary>
    Public alarmTrigger As CalculatedChannel
    Private _Titolo As String
    Private _Condition As String
    Private _CheckInterval As Integer
    ''' <summary>
    ''' The two notification intervals are in seconds; CheckIfAMessageIsToBeSent multiplies them by
    ''' 1000 to compare against millisecond differences.
    ''' </summary>
    Private _OkNotificationInterval As Integer
    Private _AlarmNotificationInterval As Integer
    Private _AlarmIncludesScreenShot As Boolean
    Private _LastCheckTime As DateTime
    ''' <summary>
    ''' These hold DateTime.MinValue until a mail is sent or StopAlarmMode runs, so the first check
    ''' is never held back by the interval.
    ''' </summary>
    Private _LastAlarmMessageTime As DateTime
    Private _LastOkMessageTime As DateTime
    Private _WaitingForData As Boolean
    Private _AlarmCheckIsRunning As Boolean
    Private _AlarmBeingConfigured As Boolean
    ''' <summary>
    ''' Written only by the constructor and SetAlarmEnable, and exposed read-only, so changing
    ''' settings through the properties does not update it until SetAlarmEnable is called again.
    ''' </summary>
    Private _AlarmIsEnabled As Boolean
    Private _OutgoingMailServer As MailServerSettingsStruct
    Private _Recipients As List(Of String)

	Private Declare Function GetActiveWindow Lib "user32" () As IntPtr

	''' <summary>
	''' The ByRef WindowRectangle receives the window bounds in Left, Top, Right, Bottom order,
	''' matching the Win32 RECT layout.
	''' </summary>
	Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr,
										  ByRef FilamentWindow As WindowRectangle) As Integer

    ''' <summary>
    ''' The setter keeps the caller's list object itself, so later edits to that list change the
    ''' recipients here too.
    ''' </summary>
    Public Property Recipients() As List(Of String)
        Set(ByVal value As List(Of String))
            _Recipients = value
        End Set
        Get
            Return _Recipients
        End Get
    End Property

    ''' <summary>
    ''' MailServerSettingsStruct is a value type, so the getter returns a copy; to change one field,
    ''' read it, modify it and assign the whole structure back.
    ''' </summary>
    Public Property OutgoingMailServer() As MailServerSettingsStruct
        Set(ByVal value As MailServerSettingsStruct)
            _OutgoingMailServer = value
        End Set
        Get
            Return _OutgoingMailServer
        End Get
    End Property

    Public Property AlarmIncludesScreenShot() As Boolean
        Set(ByVal value As Boolean)
            _AlarmIncludesScreenShot = value
        End Set
        Get
            Return _AlarmIncludesScreenShot
        End Get
    End Property

    Public Property WaitingForData() As Boolean
        Set(ByVal value As Boolean)
            _WaitingForData = value
        End Set
        Get
            Return _WaitingForData
        End Get
    End Property

    Public Property LastCheckTime() As DateTime
        Set(ByVal value As DateTime)
            _LastCheckTime = value
        End Set
        Get
            Return _LastCheckTime
        End Get
    End Property

    Public Property Title() As String
        Set(ByVal value As String)
            _Titolo = value
        End Set
        Get
            Return _Titolo
        End Get
    End Property


    Public Property CheckInterval() As Integer
        Set(ByVal value As Integer)
            _CheckInterval = value
        End Set
        Get
            Return _CheckInterval
        End Get
    End Property

    Public Property OkNotificationInterval() As Integer
        Set(ByVal value As Integer)
            _OkNotificationInterval = value
        End Set
        Get
            Return _OkNotificationInterval
        End Get
    End Property

    Public Property AlarmNotificationInterval() As Integer
        Set(ByVal value As Integer)
            _AlarmNotificationInterval = value
        End Set
        Get
            Return _AlarmNotificationInterval
        End Get
    End Property

    Public Property Condition() As String
        Set(ByVal value As String)
            _Condition = value
        End Set
        Get
            Return _Condition
        End Get
    End Property

    ''' <summary>
    ''' restituisce vero se l'allarme è configurato ed abilitato, falso altrimenti (non configurato o non abilitato)
    ''' </summary>
    Public ReadOnly Property AlarmIsEnabled() As Boolean
        Get
            Return _AlarmIsEnabled
        End Get
    End Property

    Public Property AlarmCheckIsRunning() As Boolean
        Set(ByVal value As Boolean)
            _AlarmCheckIsRunning = value
        End Set
        Get
            Return _AlarmCheckIsRunning
        End Get
    End Property

    Public Property AlarmIsBeingConfigured() As Boolean
        Set(ByVal value As Boolean)
            _AlarmBeingConfigured = value
        End Set
        Get
            Return _AlarmBeingConfigured
        End Get
    End Property

    ''' <summary>
    ''' The order matters: defaults come first because ReadAlarmSettings passes them as fallbacks
    ''' for missing registry values, SetAlarmEnable then judges the loaded values, and only then is
    ''' the loaded Condition handed to alarmTrigger.
    ''' </summary>
    Sub New()
        _AlarmIsEnabled = False
        ' Needs MdiController.ServerNodes to hold at least one element, since node 0's
        ' communication object is used.
        alarmTrigger = New CalculatedChannel(MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, MdiController.RemoteDeviceManager, MdiController.RemoteAgent, AppUtilities.RecentItems)
        _Recipients = New List(Of String)
        _AlarmCheckIsRunning = False
        _CheckInterval = 5
        _OkNotificationInterval = 600
        _AlarmNotificationInterval = 60

        With _OutgoingMailServer
            .Host = ""
            .Port = 25
            .User = ""
            .Password = ""
            .Domain = ""
            .Ssl = False
        End With
        ReadAlarmSettings()
        SetAlarmEnable()
        alarmTrigger.SetFormula(DisplayState.IsTooltipShown, _Condition, True, MdiController.CurrentAlterDeviceMode)
    End Sub

    Public Structure MailServerSettingsStruct
        Dim Host As String
        Dim Port As Integer
        Dim Domain As String
        Dim User As String
        Dim Password As String
        Dim Ssl As Boolean
    End Structure

    ''' <summary>
    ''' Each recipient is parsed as a MailAddress; the first one that throws marks the list invalid
    ''' and ends the loop. An empty list passes this check.
    ''' </summary>
    Public Sub SetAlarmEnable()
        Dim validRecipients As Boolean = True
        For Each recipient As String In _Recipients
            Try
                Dim address = New MailAddress(recipient)
            Catch
                validRecipients = False
                Exit For
            End Try
        Next
        Dim validServerSettings As Boolean = True
        ' Uses non-short-circuit And, so all terms are evaluated. For example, port 25 with a
        ' non-empty Condition and valid recipients gives True, while port 0 or an empty Condition
        ' gives False whatever the recipients are.
        _AlarmIsEnabled = validServerSettings And _OutgoingMailServer.Port <> 0 And validRecipients And Me._Condition <> ""
    End Sub

    ''' <summary>
    ''' legge le impostazioni allarme dal registry
    ''' </summary>
	Private Sub ReadAlarmSettings()
		' Each read passes the current field as its default, so a value missing from the registry
		' keeps the constructor default; the Nothing checks keep the strings non-null.
		_Titolo = StringaNonNull(CStr(GetECTClientSettingSubKeyRegistryValue("Alarm", "Title", _Titolo)))
		If _Titolo Is Nothing Then _Titolo = ""
		_Condition = StringaNonNull(CStr(GetECTClientSettingSubKeyRegistryValue("Alarm", "Condition", _Condition)))
		If _Condition Is Nothing Then _Condition = ""
		_CheckInterval = GetECTClientSettingSubKeyRegistryValue("Alarm", "CheckInterval", _CheckInterval)
		_OkNotificationInterval = GetECTClientSettingSubKeyRegistryValue("Alarm", "OkNotificationInterval", _OkNotificationInterval)
		_AlarmNotificationInterval = GetECTClientSettingSubKeyRegistryValue("Alarm", "AlarmNotificationInterval", _AlarmNotificationInterval)
		_AlarmIncludesScreenShot = GetECTClientSettingSubKeyRegistryValue("Alarm", "AlarmIncludesScreenShot", _AlarmIncludesScreenShot)

		With _OutgoingMailServer
			.Host = GetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerHost", .Host)
			If .Host Is Nothing Then .Host = ""
			.Port = CType(GetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerPort", .Port), Integer)
			.User = GetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerUsername", .User)
			.Domain = GetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerDomain", .Domain)
			.Ssl = CType(GetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerEnableSSL", .Ssl), Boolean)
		End With

		Dim RecipientsStr As String
		' The default is the current list joined with ';'. Right after construction the list is
		' empty, so the default is "".
		RecipientsStr = Join(_Recipients.ToArray, ";")
		If RecipientsStr Is Nothing Then RecipientsStr = ""
		RecipientsStr = GetECTClientSettingSubKeyRegistryValue("Alarm", "Recipients", RecipientsStr)
		If RecipientsStr Is Nothing Then RecipientsStr = ""
		If RecipientsStr <> "" Then
			' Split keeps empty parts, so "a@b;c@d;" appends three entries, the last one empty,
			' which then fails MailAddress parsing in SetAlarmEnable.
			Dim ss As String() = RecipientsStr.Split(";")
			_Recipients.AddRange(ss)
		End If
	End Sub

    ''' <summary>
    ''' salva le impostazioni allarme sul registry
    ''' </summary>
	Public Sub SaveAlarmSettings()
		' Writes the same key names that ReadAlarmSettings reads, so a later construction reloads
		' these values.
		SetECTClientSettingSubKeyRegistryValue("Alarm", "Title", _Titolo)
		SetECTClientSettingSubKeyRegistryValue("Alarm", "Condition", _Condition)
		SetECTClientSettingSubKeyRegistryValue("Alarm", "CheckInterval", _CheckInterval)
		SetECTClientSettingSubKeyRegistryValue("Alarm", "OkNotificationInterval", _OkNotificationInterval)
		SetECTClientSettingSubKeyRegistryValue("Alarm", "AlarmNotificationInterval", _AlarmNotificationInterval)
		SetECTClientSettingSubKeyRegistryValue("Alarm", "AlarmIncludesScreenShot", _AlarmIncludesScreenShot)

		With _OutgoingMailServer
			SetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerHost", .Host)
			SetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerPort", .Port)
			SetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerUsername", .User)
			SetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerDomain", .Domain)
			SetECTClientSettingSubKeyRegistryValue("Alarm", "OutgoingMailServerEnableSSL", .Ssl)
		End With

		Dim RecipientsStr As String
		' Joined with ';' to match the Split in ReadAlarmSettings.
		RecipientsStr = Join(_Recipients.ToArray, ";")
		If RecipientsStr Is Nothing Then RecipientsStr = ""
		SetECTClientSettingSubKeyRegistryValue("Alarm", "Recipients", RecipientsStr)
	End Sub

    ''' <summary>
    ''' Controlla se occorre inviare un messaggio EMAIL 
    ''' nel messaggio mette un allegato screenshot della finestra di programma aperta
    ''' </summary>
    Public Sub CheckIfAMessageIsToBeSent()

        ' Captured once so the throttle tests and the stored timestamps all use the same instant.
        Dim NowTime As DateTime = Now
        ' With the defaults, 600 s becomes 600000 ms and 60 s becomes 60000 ms.
        Dim OkMessageDeltaT_ms As Long = _OkNotificationInterval * 1000
        Dim AlarmMessageDeltaT_ms As Long = _AlarmNotificationInterval * 1000

		Dim outStr As String = ""
		Dim bOutFuncionou As Boolean

		' Evaluates the trigger held by MdiController.AlarmManager rather than this instance's
		' field. A True result takes the alarm branch, and outStr is appended to the mail body in
		' both branches.
		bOutFuncionou = MdiController.AlarmManager.alarmTrigger.GetCalculatedChannelBooleanResult(outStr)
        If bOutFuncionou Then
            'verifica sui messaggi di allarme
            If (LogManager.TicksToMilliseconds(NowTime.Ticks) - LogManager.TicksToMilliseconds(_LastAlarmMessageTime.Ticks)) < AlarmMessageDeltaT_ms Then
                Return
            End If

            ' Stays empty when screenshots are off or capturing fails, so the mail then goes out
            ' without an attachment.
            Dim tmpFileList As New List(Of String)
            Dim fileName As String = ""
            If _AlarmIncludesScreenShot Then
                'FAI LO SCREENCAPTURE
                Try
                    'cattura lo screen nella sola area di working!
                    Using bitmap As New Bitmap(My.Computer.Screen.WorkingArea.Width, My.Computer.Screen.WorkingArea.Height)

                    Dim capture As Graphics = Graphics.FromImage(bitmap)
                    capture.CopyFromScreen(New Point(0, 0), Point.Empty, bitmap.Size)
                    capture.Dispose()
                    ' The name carries the time to the second. If an existing file with that name
                    ' cannot be deleted, the screenshot is skipped rather than saved over it.
                    fileName = IO.Path.Combine(Path.GetTempPath(), "screenshot " + Now.ToString("yyyy-MM-dd HH-mm-ss") + ".jpg")
                    Dim fileOk As Boolean = True
                    If File.Exists(fileName) Then
                        Try
                            File.Delete(fileName)
                        Catch ex As Exception
                            fileOk = False
                        End Try
                    End If
                    If fileOk Then
                        'save to JPG
                        Dim icolor As ImageCodecInfo = GetEncoder("image/jpeg")
                        Dim ptc As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                        Dim parms As New EncoderParameters(1)
                        Dim p As New EncoderParameter(ptc, CType(100, Long))
                        parms.Param(0) = p
                        bitmap.Save(fileName, icolor, parms)
                        tmpFileList.Add(fileName)
                    End If
                    End Using
                Catch
                End Try

            End If 'If _AlarmIncludesScreenShot = True Then

            ' The bare Catch above swallows any capture or save failure, so this send still
            ' happens. Only _Recipients(0) is passed, in both address arguments, so an empty list
            ' throws here.
            ECTSCLibrary.Mail.SendEmail(_OutgoingMailServer.Host, _OutgoingMailServer.Port, "ALARM! " + _Titolo, _Condition + vbCrLf + outStr, _Recipients(0), _Recipients(0), tmpFileList, _OutgoingMailServer.Ssl, _OutgoingMailServer.Domain, _OutgoingMailServer.User, _OutgoingMailServer.Password)
            ' Receives the screenshot path, or "" when no screenshot was made.
            SafeKill(fileName)
            _LastAlarmMessageTime = NowTime
            ' Resetting the OK timestamp as well makes the next monitoring mail wait a full OK
            ' interval after the alarm mail.
            _LastOkMessageTime = NowTime
        Else
            'verifica sui messaggi di ok
            If (LogManager.TicksToMilliseconds(NowTime.Ticks) - LogManager.TicksToMilliseconds(_LastOkMessageTime.Ticks)) < OkMessageDeltaT_ms Then
                Return
            End If
            ' Sent with an empty attachment list and the same single-recipient rule as the alarm
            ' mail.
            ECTSCLibrary.Mail.SendEmail(_OutgoingMailServer.Host, _OutgoingMailServer.Port, "monitoring in progress .. " + _Titolo, Condition + vbCrLf + outStr, _Recipients(0), _Recipients(0), New List(Of String), _OutgoingMailServer.Ssl, _OutgoingMailServer.Domain, _OutgoingMailServer.User, _OutgoingMailServer.Password)

			_LastOkMessageTime = NowTime
		End If
	End Sub


	Public Sub StartAlarmMode()
        ' Does nothing when SetAlarmEnable last judged the settings invalid.
        If _AlarmIsEnabled Then
            _AlarmCheckIsRunning = True
        End If
    End Sub

    Public Sub StopAlarmMode()
        _AlarmCheckIsRunning = False
        ' Resetting to MinValue lets the first check after a restart send a mail at once instead
        ' of waiting out the old intervals.
        _LastCheckTime = DateTime.MinValue
        _LastAlarmMessageTime = DateTime.MinValue
        _LastOkMessageTime = DateTime.MinValue
    End Sub


    ''' <summary>
    ''' Searches the installed encoders for an exact MIME type match, returning the first hit or
    ''' Nothing.
    ''' </summary>
    Private Function GetEncoder(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    Private Structure WindowRectangle
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

End Class

End Namespace
#End If
