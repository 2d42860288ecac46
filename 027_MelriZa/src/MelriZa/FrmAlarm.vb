' Provides a dialog for editing the alarm configuration held by MdiController.AlarmManager: the
' trigger formula, check and notification intervals, and the outgoing mail server, subject and
' recipients. Load copies the manager's values into the controls and marks the alarm as being
' configured, and FormClosing clears that mark on every way out. While the dialog is open,
' CheckValidity runs on each edit to color bad fields red and to enable OK, and formula edits are
' pushed to the live trigger, which a timer keeps evaluating. OK writes everything back, enables
' the alarm and saves it. Double-clicking a {device, channel} token opens the channel picker and
' rewrites that token.
Imports System.Windows.Forms
Imports LandaVik.Costanti_e_tipi_di_base
Imports LandaVik.Standard_Forms
Imports IxneLor.CALLBACK
Imports System.Net.Mail
Imports GallaNor
Imports App.Devices
Imports AppState
Imports CalibrationLoading
Imports StreamCopy

Namespace MelriZa
Public Class FrmAlarm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Localizes the form's captions from the language data set before the formula tooltip is set,
    ''' so the tooltip text also comes from the localized table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        IxneLor.FormAndControlModule.Carico_lingua_form(MdiController.LanguageDataSet, DisplayState.TitleText, Me, Name, False)
        ToolTip1.SetToolTip(Formula, MdiController.GetLocalizedText("ToolTip", "ALARMTRIGGERCONDITION", Nothing))

    End Sub

    Private Sub FrmAlarm_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ' To quit the form by pressing escape
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
        End Select
    End Sub

    Private Sub FrmAlarm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' OK, Cancel, Escape and the window's close box all end here, so the configuring flag set
        ' in Load is always cleared.
        MdiController.AlarmManager.AlarmIsBeingConfigured = False
    End Sub


    ''' <summary>
    ''' Assigning each Text raises that control's TextChanged, so CheckValidity runs several times
    ''' while the fields are still half filled. Setting Formula.Text also pushes the stored formula
    ''' to the trigger. The explicit call at the end is the one that sees every field filled.
    ''' </summary>
    Private Sub frmAlarm_Load(sender As Object, e As EventArgs) Handles Me.Load

        Formula.Text = MdiController.AlarmManager.Condition
        StatusCheckInterval.Value = MdiController.AlarmManager.CheckInterval
        OkStatusNotificationInterval.Value = MdiController.AlarmManager.OkNotificationInterval
        AlarmStatusNotificationInterval.Value = MdiController.AlarmManager.AlarmNotificationInterval

        MailSubject.Text = MdiController.AlarmManager.Title
        MailServerHost.Text = MdiController.AlarmManager.OutgoingMailServer.Host
        MailServerPort.Value = MdiController.AlarmManager.OutgoingMailServer.Port
        MailServerUser.Text = MdiController.AlarmManager.OutgoingMailServer.User
        MailServerPassword.Text = MdiController.AlarmManager.OutgoingMailServer.Password
        MailServerDomain.Text = MdiController.AlarmManager.OutgoingMailServer.Domain
        MailServerEnableSSL.Checked = MdiController.AlarmManager.OutgoingMailServer.Ssl

        ' Uses ";" as the separator, the same one that CheckValidity and OK split on, so a list
        ' survives a load and save unchanged.
        Recipients.Text = Join(MdiController.AlarmManager.Recipients.ToArray(), ";")

        IncludeScreenShot.Checked = MdiController.AlarmManager.AlarmIncludesScreenShot

        CheckValidity()
        ' Set only after the controls are filled. FormClosing resets it.
        MdiController.AlarmManager.AlarmIsBeingConfigured = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        CheckValidity()
        MdiController.AlarmManager.Condition = Formula.Text
        MdiController.AlarmManager.CheckInterval = StatusCheckInterval.Value
        MdiController.AlarmManager.OkNotificationInterval = OkStatusNotificationInterval.Value
        MdiController.AlarmManager.AlarmNotificationInterval = AlarmStatusNotificationInterval.Value

        MdiController.AlarmManager.Title = MailSubject.Text
        Dim MailServer As AlarmClass.MailServerSettingsStruct
        MailServer.Host = MailServerHost.Text
        MailServer.Port = MailServerPort.Value
        MailServer.User = MailServerUser.Text
        ' The password box is filled on load, so saving stores whatever it then holds,
        ' including an empty string.
        MailServer.Password = MailServerPassword.Text
        MailServer.Domain = MailServerDomain.Text
        MailServer.Ssl = MailServerEnableSSL.Checked

        ' The struct is filled locally and then assigned as a whole, replacing every mail server
        ' field at once.
        MdiController.AlarmManager.OutgoingMailServer = MailServer

        Dim rcpts As New List(Of String)
        rcpts.AddRange(Split(Recipients.Text, ";"))
        MdiController.AlarmManager.Recipients = rcpts

        MdiController.AlarmManager.AlarmIncludesScreenShot = IncludeScreenShot.Checked

        ' All settings are assigned first, so that enabling and saving both see the edited values.
        MdiController.AlarmManager.SetAlarmEnable()
        MdiController.AlarmManager.SaveAlarmSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Formula_TextChanged(sender As Object, e As EventArgs) Handles Formula.TextChanged
        CheckValidity()
        ' The formula is handed to the trigger on every change, even an empty or partial one, so
        ' the Result check on the timer works on what is currently typed.
        MdiController.AlarmManager.alarmTrigger.SetFormula(DisplayState.IsTooltipShown, Formula.Text, True, MdiController.CurrentAlterDeviceMode)

    End Sub

    Private Sub MailSubject_TextChanged(sender As Object, e As EventArgs) Handles MailSubject.TextChanged
        CheckValidity()
    End Sub

    Private Sub MailServerHost_TextChanged(sender As Object, e As EventArgs) Handles MailServerHost.TextChanged
        CheckValidity()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Not (MdiController.AlarmManager.alarmTrigger Is Nothing) Then
            ' On each tick the trigger's condition is checked, with the Result box's text as
            ' argument. The guard skips ticks while no trigger exists.
            MdiController.AlarmManager.alarmTrigger.VerificaCondizione(Result.Text)
        End If
    End Sub

    ''' <summary>
    ''' Result of the last CheckValidity run. It covers all four checked fields, not only the
    ''' formula.
    ''' </summary>
    Dim FormulaOk As Boolean

    ''' <summary>
    ''' Each of recipients, formula, subject and host is checked independently and colored red or
    ''' white. OK is enabled only if all of them pass.
    ''' </summary>
    Public Sub CheckValidity()
        FormulaOk = True
        If Recipients.Text = "" Then
            Recipients.BackColor = Color.Red
            FormulaOk = False
        Else
            Dim recipientList As List(Of String)
            recipientList = New List(Of String)
            recipientList.AddRange(Split(Recipients.Text, ";"))

            Dim retOk As Boolean
            retOk = True
            For Each s As String In recipientList
                Try
                    ' MailAddress throws on empty or malformed text. The first failure ends the
                    ' loop and marks the field red.
                    Dim x As New System.Net.Mail.MailAddress(s)
                Catch ex As Exception
                    retOk = False
                    Exit For
                End Try
            Next
            If retOk Then
                Recipients.BackColor = Color.White
            Else
                Recipients.BackColor = Color.Red
                FormulaOk = False
            End If
        End If
        If Formula.Text = "" Then
            Formula.BackColor = Color.Red
            FormulaOk = False
        Else
            Formula.BackColor = Color.White
        End If
        If MailSubject.Text = "" Then
            MailSubject.BackColor = Color.Red
            FormulaOk = False
        Else
            MailSubject.BackColor = Color.White
        End If
        If MailServerHost.Text = "" Then
            MailServerHost.BackColor = Color.Red
            FormulaOk = False
        Else
            MailServerHost.BackColor = Color.White
        End If
        OK_Button.Enabled = FormulaOk
    End Sub

    Private Sub Recipients_TextChanged(sender As Object, e As EventArgs) Handles Recipients.TextChanged
        CheckValidity()
    End Sub

    Private Sub Formula_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Formula.MouseDoubleClick
        CambiaCanale(Formula, e)
    End Sub

    Public Sub CambiaCanale(ByVal FormulaBox As Windows.Forms.TextBox, ByVal e As MouseEventArgs)

        Dim I As Integer
        Dim J As Integer
        Dim Par As String
        Dim S As String


        ' GetCharIndexFromPosition is 0-based and InStr is 1-based, hence +1. Example: "A+{X, 3}",
        ' clicking on X (index 3) gives J=8, the closing brace, and I=3, the opening brace.
        J = InStr(FormulaBox.GetCharIndexFromPosition(e.Location) + 1, FormulaBox.Text, "}")
        I = InStrRev(FormulaBox.Text, "{", FormulaBox.GetCharIndexFromPosition(e.Location) + 1)

        ' The click must lie between a "{" and a later "}". Otherwise nothing happens.
        If I > 0 And J > I Then

            ' In the example, Mid(text, 4, 4) yields "X, 3", the text between the braces.
            Par = Mid(FormulaBox.Text, I + 1, J - I - 1)

            If Par.Contains(",") Then

                Dim MyParSplit() As String

                MyParSplit = Split(Par, ",")

                ' Only exactly two comma-separated parts are handled. "{A,B,C}" is ignored.
                If UBound(MyParSplit) = 1 Then

                    MyParSplit(0) = MyParSplit(0).Trim
                    MyParSplit(1) = MyParSplit(1).Trim


                    CommonModuleAC.SuperDebugPrint(MyParSplit(0) & "   " & MyParSplit(1))


                    ' I, read as a 0-based index, is the character after "{", so the selection
                    ' highlights just the token contents ("X, 3").
                    FormulaBox.SelectionStart = I
                    FormulaBox.SelectionLength = J - I - 1

                    DisplayState.Settings.Type = CalibrationLoader.SharedMessage
                    DisplayState.Settings.CommParameters = CalibrationLoader.SharedCounter
                    DisplayState.Settings.DeviceSerialNumber = ""
                    DisplayState.Settings.RecordNumber = 0

                    AppUtilities.SaveDeviceInformation(MyParSplit(0).ToUpper)

                    DisplayState.Settings.Used = True

                    DisplayState.Settings.Extended = False

                    DisplayState.Settings.Host = "Channels"

                    DisplayState.Settings.Modified = False

                    DisplayState.Settings.Enabled = True

                    ReDim DisplayState.PageRecords(0)

                    Call DisplayState.PageRecords(0).Reset()

                    ' A second part such as "*5" selects group 5, and only numeric text after
                    ' removing the stars is taken. Any other text is taken as a channel caption.
                    If MyParSplit(1).Trim.StartsWith("*") Then

                        Dim retstr1 As String = MyParSplit(1).Replace("*", "")

                        If IsNumeric(retstr1) Then
                            DisplayState.PageRecords(0).Group = retstr1
                        End If

                    Else

                        DisplayState.PageRecords(0).Caption = MyParSplit(1).Trim

                    End If

                    DisplayState.Settings.Used = True

                    DisplayState.Settings.Extended = False

                    DisplayState.Settings.Host = "Channels"


                    ' The dialog runs with TscIsActive forced on. The previous value is restored
                    ' after it closes.
                    Dim previousTscState As Boolean = MdiController.TscIsActive


                    MdiController.TscIsActive = True

                    DisplayState.PendingCount = -1

                    FrmDeviceChannel.ShowDialog(frmMDI)

                    MdiController.TscIsActive = previousTscState


                    ' An empty OmeCode after the dialog leaves the formula unchanged.
                    If DisplayState.Settings.OmeCode <> "" Then

                        If DisplayState.Settings.RecordType Then

                            If DisplayState.PageRecords(0).Caption <> "" Then

                                ' The replacement keeps Substring(0, I) ("A+{") and everything
                                ' from index J-1 ("}"). The example becomes "A+{" & OmeCode & ","
                                ' & caption & "}". Assigning Text re-runs validation and pushes
                                ' the new formula to the trigger.
                                Dim goesnamefilter As String = DisplayState.PageRecords(0).Caption

                                ' METTERE IL CALCULATED CHANNEL NEL FORMULA BOX
                                FormulaBox.Text = FormulaBox.Text.Substring(0, I) & DisplayState.Settings.OmeCode & "," & goesnamefilter & FormulaBox.Text.Substring((J) - 1, FormulaBox.Text.Length - (J - 1))

                            End If


                        Else

                            ' Val returns 0 for text with no leading number, so such a group still
                            ' passes the > -1 test.
                            Dim rtstr As Double = Val(DisplayState.PageRecords(0).Group)

                            If rtstr > -1 Then


                                ' The group is written back with a "*" prefix, the form the parser
                                ' above recognizes as a group, so the token can be double-clicked
                                ' again.
                                S = "*" & CStr(DisplayState.PageRecords(0).Group).Trim


                                ' METTERE IL CALCULATED CHANNEL NEL FORMULA BOX
                                FormulaBox.Text = FormulaBox.Text.Substring(0, I) & DisplayState.Settings.OmeCode & "," & S & FormulaBox.Text.Substring((J) - 1, FormulaBox.Text.Length - (J - 1))

                                Exit Sub
                            End If

                        End If

                    End If

                End If

            End If

        End If

    End Sub

End Class
End Namespace
