Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAlarm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAlarm))
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.commandlayout = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.ConditionGroup = New System.Windows.Forms.GroupBox
        Me.CpditionLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ResultGroup = New System.Windows.Forms.GroupBox
        Me.Result = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.FormulaGroup = New System.Windows.Forms.GroupBox
        Me.Formula = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.IntervalsGroup = New System.Windows.Forms.GroupBox
        Me.IntervalsLayout = New System.Windows.Forms.TableLayoutPanel
        Me.AlarmStatusNotificationInterval = New DevComponents.Editors.IntegerInput
        Me.OkStatusNotificationInterval = New DevComponents.Editors.IntegerInput
        Me.ReadIntervalLabel = New DevComponents.DotNetBar.LabelX
        Me.OkIntervalLabel = New DevComponents.DotNetBar.LabelX
        Me.AlarmIntervalLabel = New DevComponents.DotNetBar.LabelX
        Me.StatusCheckInterval = New DevComponents.Editors.IntegerInput
        Me.MailGroup = New System.Windows.Forms.GroupBox
        Me.maillayout = New System.Windows.Forms.TableLayoutPanel
        Me.mailtitlelayout = New System.Windows.Forms.TableLayoutPanel
        Me.Recipients = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.mailsubjectlabel = New DevComponents.DotNetBar.LabelX
        Me.MailSubject = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.mailrecipientslabel = New DevComponents.DotNetBar.LabelX
        Me.attachedscreenshotlabel = New DevComponents.DotNetBar.LabelX
        Me.IncludeScreenShot = New System.Windows.Forms.CheckBox
        Me.mailparametersandrecipientslayout = New System.Windows.Forms.TableLayoutPanel
        Me.MailServerParametersGroup = New System.Windows.Forms.GroupBox
        Me.mailserverparameterslayout = New System.Windows.Forms.TableLayoutPanel
        Me.mailserverhostlabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerHost = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.mailserverportlabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerPort = New DevComponents.Editors.IntegerInput
        Me.mailserverenablessllabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerEnableSSL = New DevComponents.DotNetBar.Controls.CheckBoxX
        Me.mailserveruserlabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerUser = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.mailserverpasswordlabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerPassword = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.mailserverdomainlabel = New DevComponents.DotNetBar.LabelX
        Me.MailServerDomain = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainLayout.SuspendLayout()
        Me.commandlayout.SuspendLayout()
        Me.ConditionGroup.SuspendLayout()
        Me.CpditionLayout.SuspendLayout()
        Me.ResultGroup.SuspendLayout()
        Me.FormulaGroup.SuspendLayout()
        Me.IntervalsGroup.SuspendLayout()
        Me.IntervalsLayout.SuspendLayout()
        CType(Me.AlarmStatusNotificationInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OkStatusNotificationInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusCheckInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MailGroup.SuspendLayout()
        Me.maillayout.SuspendLayout()
        Me.mailtitlelayout.SuspendLayout()
        Me.mailparametersandrecipientslayout.SuspendLayout()
        Me.MailServerParametersGroup.SuspendLayout()
        Me.mailserverparameterslayout.SuspendLayout()
        CType(Me.MailServerPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.Controls.Add(Me.commandlayout, 0, 3)
        Me.MainLayout.Controls.Add(Me.ConditionGroup, 0, 0)
        Me.MainLayout.Controls.Add(Me.IntervalsGroup, 0, 1)
        Me.MainLayout.Controls.Add(Me.MailGroup, 0, 2)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 4
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.MainLayout.Size = New System.Drawing.Size(784, 522)
        Me.MainLayout.TabIndex = 0
        '
        'commandlayout
        '
        Me.commandlayout.ColumnCount = 3
        Me.commandlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.commandlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.commandlayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.commandlayout.Controls.Add(Me.OK_Button, 1, 0)
        Me.commandlayout.Controls.Add(Me.Cancel_Button, 2, 0)
        Me.commandlayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.commandlayout.Location = New System.Drawing.Point(3, 485)
        Me.commandlayout.Name = "commandlayout"
        Me.commandlayout.RowCount = 1
        Me.commandlayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.commandlayout.Size = New System.Drawing.Size(778, 34)
        Me.commandlayout.TabIndex = 9
        '
        'OK_Button
        '
        Me.OK_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_Button.Enabled = False
        Me.OK_Button.Location = New System.Drawing.Point(569, 0)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 31)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "BUTTON_OK"
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel_Button.Location = New System.Drawing.Point(675, 0)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 31)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Tag = "BUTTON_CANCEL"
        Me.Cancel_Button.Text = "Cancel"
        '
        'ConditionGroup
        '
        Me.ConditionGroup.BackColor = System.Drawing.Color.White
        Me.ConditionGroup.Controls.Add(Me.CpditionLayout)
        Me.ConditionGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConditionGroup.Location = New System.Drawing.Point(3, 3)
        Me.ConditionGroup.Name = "ConditionGroup"
        Me.ConditionGroup.Size = New System.Drawing.Size(778, 114)
        Me.ConditionGroup.TabIndex = 0
        Me.ConditionGroup.TabStop = False
        Me.ConditionGroup.Tag = "CONDITIONGROUP"
        Me.ConditionGroup.Text = "condition"
        '
        'CpditionLayout
        '
        Me.CpditionLayout.ColumnCount = 2
        Me.CpditionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CpditionLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CpditionLayout.Controls.Add(Me.ResultGroup, 1, 0)
        Me.CpditionLayout.Controls.Add(Me.FormulaGroup, 0, 0)
        Me.CpditionLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CpditionLayout.Location = New System.Drawing.Point(3, 18)
        Me.CpditionLayout.Name = "CpditionLayout"
        Me.CpditionLayout.RowCount = 1
        Me.CpditionLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CpditionLayout.Size = New System.Drawing.Size(772, 93)
        Me.CpditionLayout.TabIndex = 0
        '
        'ResultGroup
        '
        Me.ResultGroup.BackColor = System.Drawing.Color.White
        Me.ResultGroup.Controls.Add(Me.Result)
        Me.ResultGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultGroup.Location = New System.Drawing.Point(389, 3)
        Me.ResultGroup.Name = "ResultGroup"
        Me.ResultGroup.Size = New System.Drawing.Size(380, 87)
        Me.ResultGroup.TabIndex = 1
        Me.ResultGroup.TabStop = False
        Me.ResultGroup.Tag = "RESULTGROUP"
        Me.ResultGroup.Text = "current status"
        '
        'Result
        '
        Me.Result.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.Result.Border.Class = "TextBoxBorder"
        Me.Result.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Result.DisabledBackColor = System.Drawing.Color.White
        Me.Result.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Result.ForeColor = System.Drawing.Color.Black
        Me.Result.Location = New System.Drawing.Point(3, 18)
        Me.Result.Multiline = True
        Me.Result.Name = "Result"
        Me.Result.PreventEnterBeep = True
        Me.Result.ReadOnly = True
        Me.Result.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Result.Size = New System.Drawing.Size(374, 66)
        Me.Result.TabIndex = 0
        '
        'FormulaGroup
        '
        Me.FormulaGroup.BackColor = System.Drawing.Color.White
        Me.FormulaGroup.Controls.Add(Me.Formula)
        Me.FormulaGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormulaGroup.Location = New System.Drawing.Point(3, 3)
        Me.FormulaGroup.Name = "FormulaGroup"
        Me.FormulaGroup.Size = New System.Drawing.Size(380, 87)
        Me.FormulaGroup.TabIndex = 0
        Me.FormulaGroup.TabStop = False
        Me.FormulaGroup.Tag = "FORMULAGROUP"
        Me.FormulaGroup.Text = "formula"
        '
        'Formula
        '
        Me.Formula.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.Formula.Border.Class = "TextBoxBorder"
        Me.Formula.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Formula.DisabledBackColor = System.Drawing.Color.White
        Me.Formula.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Formula.ForeColor = System.Drawing.Color.Black
        Me.Formula.Location = New System.Drawing.Point(3, 18)
        Me.Formula.Name = "Formula"
        Me.Formula.PreventEnterBeep = True
        Me.Formula.Size = New System.Drawing.Size(374, 22)
        Me.Formula.TabIndex = 0
        '
        'IntervalsGroup
        '
        Me.IntervalsGroup.BackColor = System.Drawing.Color.White
        Me.IntervalsGroup.Controls.Add(Me.IntervalsLayout)
        Me.IntervalsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntervalsGroup.Location = New System.Drawing.Point(3, 123)
        Me.IntervalsGroup.Name = "IntervalsGroup"
        Me.IntervalsGroup.Size = New System.Drawing.Size(778, 120)
        Me.IntervalsGroup.TabIndex = 1
        Me.IntervalsGroup.TabStop = False
        Me.IntervalsGroup.Tag = "INTERVALSGROUP"
        Me.IntervalsGroup.Text = "intervals"
        '
        'IntervalsLayout
        '
        Me.IntervalsLayout.ColumnCount = 2
        Me.IntervalsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 79.40414!))
        Me.IntervalsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.59586!))
        Me.IntervalsLayout.Controls.Add(Me.AlarmStatusNotificationInterval, 1, 2)
        Me.IntervalsLayout.Controls.Add(Me.OkStatusNotificationInterval, 1, 1)
        Me.IntervalsLayout.Controls.Add(Me.ReadIntervalLabel, 0, 0)
        Me.IntervalsLayout.Controls.Add(Me.OkIntervalLabel, 0, 1)
        Me.IntervalsLayout.Controls.Add(Me.AlarmIntervalLabel, 0, 2)
        Me.IntervalsLayout.Controls.Add(Me.StatusCheckInterval, 1, 0)
        Me.IntervalsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntervalsLayout.Location = New System.Drawing.Point(3, 18)
        Me.IntervalsLayout.Name = "IntervalsLayout"
        Me.IntervalsLayout.RowCount = 4
        Me.IntervalsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IntervalsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IntervalsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.IntervalsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IntervalsLayout.Size = New System.Drawing.Size(772, 99)
        Me.IntervalsLayout.TabIndex = 0
        '
        'AlarmStatusNotificationInterval
        '
        '
        '
        '
        Me.AlarmStatusNotificationInterval.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.AlarmStatusNotificationInterval.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AlarmStatusNotificationInterval.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.AlarmStatusNotificationInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlarmStatusNotificationInterval.Location = New System.Drawing.Point(615, 63)
        Me.AlarmStatusNotificationInterval.MaxValue = 3600
        Me.AlarmStatusNotificationInterval.MinValue = 60
        Me.AlarmStatusNotificationInterval.Name = "AlarmStatusNotificationInterval"
        Me.AlarmStatusNotificationInterval.ShowUpDown = True
        Me.AlarmStatusNotificationInterval.Size = New System.Drawing.Size(154, 22)
        Me.AlarmStatusNotificationInterval.TabIndex = 5
        Me.AlarmStatusNotificationInterval.Value = 60
        '
        'OkStatusNotificationInterval
        '
        '
        '
        '
        Me.OkStatusNotificationInterval.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.OkStatusNotificationInterval.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.OkStatusNotificationInterval.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.OkStatusNotificationInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OkStatusNotificationInterval.Location = New System.Drawing.Point(615, 33)
        Me.OkStatusNotificationInterval.MaxValue = 86400
        Me.OkStatusNotificationInterval.MinValue = 600
        Me.OkStatusNotificationInterval.Name = "OkStatusNotificationInterval"
        Me.OkStatusNotificationInterval.ShowUpDown = True
        Me.OkStatusNotificationInterval.Size = New System.Drawing.Size(154, 22)
        Me.OkStatusNotificationInterval.TabIndex = 4
        Me.OkStatusNotificationInterval.Value = 600
        '
        'ReadIntervalLabel
        '
        '
        '
        '
        Me.ReadIntervalLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ReadIntervalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReadIntervalLabel.Location = New System.Drawing.Point(3, 3)
        Me.ReadIntervalLabel.Name = "ReadIntervalLabel"
        Me.ReadIntervalLabel.Size = New System.Drawing.Size(606, 24)
        Me.ReadIntervalLabel.TabIndex = 0
        Me.ReadIntervalLabel.Tag = "READINTERVALLABEL"
        Me.ReadIntervalLabel.Text = "Interval between 2 checks"
        '
        'OkIntervalLabel
        '
        '
        '
        '
        Me.OkIntervalLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.OkIntervalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OkIntervalLabel.Location = New System.Drawing.Point(3, 33)
        Me.OkIntervalLabel.Name = "OkIntervalLabel"
        Me.OkIntervalLabel.Size = New System.Drawing.Size(606, 24)
        Me.OkIntervalLabel.TabIndex = 1
        Me.OkIntervalLabel.Tag = "NOTIFICATIONINTERVALLABEL"
        Me.OkIntervalLabel.Text = "Interval between 2 notifications of Ok status"
        '
        'AlarmIntervalLabel
        '
        '
        '
        '
        Me.AlarmIntervalLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AlarmIntervalLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlarmIntervalLabel.Location = New System.Drawing.Point(3, 63)
        Me.AlarmIntervalLabel.Name = "AlarmIntervalLabel"
        Me.AlarmIntervalLabel.Size = New System.Drawing.Size(606, 24)
        Me.AlarmIntervalLabel.TabIndex = 2
        Me.AlarmIntervalLabel.Tag = "ALARMINTERVALLABEL"
        Me.AlarmIntervalLabel.Text = "Interval between 2 notifications of Alarm status"
        '
        'StatusCheckInterval
        '
        '
        '
        '
        Me.StatusCheckInterval.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.StatusCheckInterval.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.StatusCheckInterval.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.StatusCheckInterval.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusCheckInterval.Location = New System.Drawing.Point(615, 3)
        Me.StatusCheckInterval.MaxValue = 3600
        Me.StatusCheckInterval.MinValue = 1
        Me.StatusCheckInterval.Name = "StatusCheckInterval"
        Me.StatusCheckInterval.ShowUpDown = True
        Me.StatusCheckInterval.Size = New System.Drawing.Size(154, 22)
        Me.StatusCheckInterval.TabIndex = 3
        Me.StatusCheckInterval.Value = 5
        '
        'MailGroup
        '
        Me.MailGroup.BackColor = System.Drawing.Color.White
        Me.MailGroup.Controls.Add(Me.maillayout)
        Me.MailGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailGroup.Location = New System.Drawing.Point(3, 249)
        Me.MailGroup.Name = "MailGroup"
        Me.MailGroup.Size = New System.Drawing.Size(778, 230)
        Me.MailGroup.TabIndex = 2
        Me.MailGroup.TabStop = False
        Me.MailGroup.Tag = "MAILGROUP"
        Me.MailGroup.Text = "notification mail"
        '
        'maillayout
        '
        Me.maillayout.ColumnCount = 1
        Me.maillayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.maillayout.Controls.Add(Me.mailtitlelayout, 0, 0)
        Me.maillayout.Controls.Add(Me.mailparametersandrecipientslayout, 0, 1)
        Me.maillayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.maillayout.Location = New System.Drawing.Point(3, 18)
        Me.maillayout.Name = "maillayout"
        Me.maillayout.RowCount = 2
        Me.maillayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.maillayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 107.0!))
        Me.maillayout.Size = New System.Drawing.Size(772, 209)
        Me.maillayout.TabIndex = 0
        '
        'mailtitlelayout
        '
        Me.mailtitlelayout.ColumnCount = 2
        Me.mailtitlelayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.34726!))
        Me.mailtitlelayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.65274!))
        Me.mailtitlelayout.Controls.Add(Me.Recipients, 1, 1)
        Me.mailtitlelayout.Controls.Add(Me.mailsubjectlabel, 0, 0)
        Me.mailtitlelayout.Controls.Add(Me.MailSubject, 1, 0)
        Me.mailtitlelayout.Controls.Add(Me.mailrecipientslabel, 0, 1)
        Me.mailtitlelayout.Controls.Add(Me.attachedscreenshotlabel, 0, 2)
        Me.mailtitlelayout.Controls.Add(Me.IncludeScreenShot, 1, 2)
        Me.mailtitlelayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailtitlelayout.Location = New System.Drawing.Point(3, 3)
        Me.mailtitlelayout.Name = "mailtitlelayout"
        Me.mailtitlelayout.RowCount = 4
        Me.mailtitlelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.mailtitlelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.mailtitlelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.mailtitlelayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mailtitlelayout.Size = New System.Drawing.Size(766, 96)
        Me.mailtitlelayout.TabIndex = 0
        '
        'Recipients
        '
        Me.Recipients.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.Recipients.Border.Class = "TextBoxBorder"
        Me.Recipients.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Recipients.DisabledBackColor = System.Drawing.Color.White
        Me.Recipients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Recipients.ForeColor = System.Drawing.Color.Black
        Me.Recipients.Location = New System.Drawing.Point(381, 33)
        Me.Recipients.Name = "Recipients"
        Me.Recipients.PreventEnterBeep = True
        Me.Recipients.Size = New System.Drawing.Size(382, 22)
        Me.Recipients.TabIndex = 7
        '
        'mailsubjectlabel
        '
        '
        '
        '
        Me.mailsubjectlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailsubjectlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailsubjectlabel.Location = New System.Drawing.Point(3, 3)
        Me.mailsubjectlabel.Name = "mailsubjectlabel"
        Me.mailsubjectlabel.Size = New System.Drawing.Size(372, 24)
        Me.mailsubjectlabel.TabIndex = 0
        Me.mailsubjectlabel.Tag = "MAILSUBJECT"
        Me.mailsubjectlabel.Text = "mail subject"
        '
        'MailSubject
        '
        Me.MailSubject.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MailSubject.Border.Class = "TextBoxBorder"
        Me.MailSubject.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailSubject.DisabledBackColor = System.Drawing.Color.White
        Me.MailSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailSubject.ForeColor = System.Drawing.Color.Black
        Me.MailSubject.Location = New System.Drawing.Point(381, 3)
        Me.MailSubject.Name = "MailSubject"
        Me.MailSubject.PreventEnterBeep = True
        Me.MailSubject.Size = New System.Drawing.Size(382, 22)
        Me.MailSubject.TabIndex = 1
        '
        'mailrecipientslabel
        '
        '
        '
        '
        Me.mailrecipientslabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailrecipientslabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailrecipientslabel.Location = New System.Drawing.Point(3, 33)
        Me.mailrecipientslabel.Name = "mailrecipientslabel"
        Me.mailrecipientslabel.Size = New System.Drawing.Size(372, 24)
        Me.mailrecipientslabel.TabIndex = 6
        Me.mailrecipientslabel.Tag = "MAILRECIPIENTSLABEL"
        Me.mailrecipientslabel.Text = "recipients"
        '
        'attachedscreenshotlabel
        '
        '
        '
        '
        Me.attachedscreenshotlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.attachedscreenshotlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.attachedscreenshotlabel.Location = New System.Drawing.Point(3, 63)
        Me.attachedscreenshotlabel.Name = "attachedscreenshotlabel"
        Me.attachedscreenshotlabel.Size = New System.Drawing.Size(372, 24)
        Me.attachedscreenshotlabel.TabIndex = 8
        Me.attachedscreenshotlabel.Tag = "INCLUDESCREENSHOTLABEL"
        Me.attachedscreenshotlabel.Text = "screen shot is attached"
        '
        'IncludeScreenShot
        '
        Me.IncludeScreenShot.AutoSize = True
        Me.IncludeScreenShot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IncludeScreenShot.Location = New System.Drawing.Point(381, 63)
        Me.IncludeScreenShot.Name = "IncludeScreenShot"
        Me.IncludeScreenShot.Size = New System.Drawing.Size(382, 24)
        Me.IncludeScreenShot.TabIndex = 9
        Me.IncludeScreenShot.UseVisualStyleBackColor = True
        '
        'mailparametersandrecipientslayout
        '
        Me.mailparametersandrecipientslayout.ColumnCount = 1
        Me.mailparametersandrecipientslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.mailparametersandrecipientslayout.Controls.Add(Me.MailServerParametersGroup, 0, 0)
        Me.mailparametersandrecipientslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailparametersandrecipientslayout.Location = New System.Drawing.Point(3, 105)
        Me.mailparametersandrecipientslayout.Name = "mailparametersandrecipientslayout"
        Me.mailparametersandrecipientslayout.RowCount = 1
        Me.mailparametersandrecipientslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.mailparametersandrecipientslayout.Size = New System.Drawing.Size(766, 101)
        Me.mailparametersandrecipientslayout.TabIndex = 1
        '
        'MailServerParametersGroup
        '
        Me.MailServerParametersGroup.BackColor = System.Drawing.Color.White
        Me.MailServerParametersGroup.Controls.Add(Me.mailserverparameterslayout)
        Me.MailServerParametersGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerParametersGroup.Location = New System.Drawing.Point(3, 3)
        Me.MailServerParametersGroup.Name = "MailServerParametersGroup"
        Me.MailServerParametersGroup.Size = New System.Drawing.Size(760, 95)
        Me.MailServerParametersGroup.TabIndex = 1
        Me.MailServerParametersGroup.TabStop = False
        Me.MailServerParametersGroup.Tag = "MAILSERVERPARAMETERSGROUP"
        Me.MailServerParametersGroup.Text = "mail server parameters"
        '
        'mailserverparameterslayout
        '
        Me.mailserverparameterslayout.ColumnCount = 6
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.mailserverparameterslayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 14.0!))
        Me.mailserverparameterslayout.Controls.Add(Me.mailserverhostlabel, 0, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerHost, 1, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.mailserverportlabel, 2, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerPort, 3, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.mailserverenablessllabel, 4, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerEnableSSL, 5, 0)
        Me.mailserverparameterslayout.Controls.Add(Me.mailserveruserlabel, 0, 1)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerUser, 1, 1)
        Me.mailserverparameterslayout.Controls.Add(Me.mailserverpasswordlabel, 2, 1)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerPassword, 3, 1)
        Me.mailserverparameterslayout.Controls.Add(Me.mailserverdomainlabel, 4, 1)
        Me.mailserverparameterslayout.Controls.Add(Me.MailServerDomain, 5, 1)
        Me.mailserverparameterslayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverparameterslayout.Location = New System.Drawing.Point(3, 18)
        Me.mailserverparameterslayout.Name = "mailserverparameterslayout"
        Me.mailserverparameterslayout.RowCount = 3
        Me.mailserverparameterslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.mailserverparameterslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.mailserverparameterslayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mailserverparameterslayout.Size = New System.Drawing.Size(754, 74)
        Me.mailserverparameterslayout.TabIndex = 0
        '
        'mailserverhostlabel
        '
        '
        '
        '
        Me.mailserverhostlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserverhostlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverhostlabel.Location = New System.Drawing.Point(3, 3)
        Me.mailserverhostlabel.Name = "mailserverhostlabel"
        Me.mailserverhostlabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserverhostlabel.TabIndex = 1
        Me.mailserverhostlabel.Tag = "MAILSERVERHOSTLABEL"
        Me.mailserverhostlabel.Text = "mail server host"
        '
        'MailServerHost
        '
        Me.MailServerHost.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MailServerHost.Border.Class = "TextBoxBorder"
        Me.MailServerHost.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerHost.DisabledBackColor = System.Drawing.Color.White
        Me.MailServerHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerHost.ForeColor = System.Drawing.Color.Black
        Me.MailServerHost.Location = New System.Drawing.Point(93, 3)
        Me.MailServerHost.Name = "MailServerHost"
        Me.MailServerHost.PreventEnterBeep = True
        Me.MailServerHost.Size = New System.Drawing.Size(220, 22)
        Me.MailServerHost.TabIndex = 2
        '
        'mailserverportlabel
        '
        '
        '
        '
        Me.mailserverportlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserverportlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverportlabel.Location = New System.Drawing.Point(319, 3)
        Me.mailserverportlabel.Name = "mailserverportlabel"
        Me.mailserverportlabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserverportlabel.TabIndex = 3
        Me.mailserverportlabel.Tag = "MAILSERVERPORTLABEL"
        Me.mailserverportlabel.Text = "mail server port"
        '
        'MailServerPort
        '
        '
        '
        '
        Me.MailServerPort.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.MailServerPort.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerPort.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.MailServerPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerPort.Location = New System.Drawing.Point(409, 3)
        Me.MailServerPort.MaxValue = 65535
        Me.MailServerPort.MinValue = 0
        Me.MailServerPort.Name = "MailServerPort"
        Me.MailServerPort.ShowUpDown = True
        Me.MailServerPort.Size = New System.Drawing.Size(144, 22)
        Me.MailServerPort.TabIndex = 3
        '
        'mailserverenablessllabel
        '
        '
        '
        '
        Me.mailserverenablessllabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserverenablessllabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverenablessllabel.Location = New System.Drawing.Point(559, 3)
        Me.mailserverenablessllabel.Name = "mailserverenablessllabel"
        Me.mailserverenablessllabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserverenablessllabel.TabIndex = 11
        Me.mailserverenablessllabel.Tag = "MAILSERVERENABLESSLLABEL"
        Me.mailserverenablessllabel.Text = "enable ssl"
        '
        'MailServerEnableSSL
        '
        '
        '
        '
        Me.MailServerEnableSSL.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerEnableSSL.CheckBoxPosition = DevComponents.DotNetBar.eCheckBoxPosition.Bottom
        Me.MailServerEnableSSL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerEnableSSL.Location = New System.Drawing.Point(649, 3)
        Me.MailServerEnableSSL.Name = "MailServerEnableSSL"
        Me.MailServerEnableSSL.Size = New System.Drawing.Size(102, 24)
        Me.MailServerEnableSSL.Style = DevComponents.DotNetBar.eDotNetBarStyle.Metro
        Me.MailServerEnableSSL.TabIndex = 4
        '
        'mailserveruserlabel
        '
        '
        '
        '
        Me.mailserveruserlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserveruserlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserveruserlabel.Location = New System.Drawing.Point(3, 33)
        Me.mailserveruserlabel.Name = "mailserveruserlabel"
        Me.mailserveruserlabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserveruserlabel.TabIndex = 5
        Me.mailserveruserlabel.Tag = "MAILSERVERUSERLABEL"
        Me.mailserveruserlabel.Text = "user name"
        '
        'MailServerUser
        '
        Me.MailServerUser.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MailServerUser.Border.Class = "TextBoxBorder"
        Me.MailServerUser.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerUser.DisabledBackColor = System.Drawing.Color.White
        Me.MailServerUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerUser.ForeColor = System.Drawing.Color.Black
        Me.MailServerUser.Location = New System.Drawing.Point(93, 33)
        Me.MailServerUser.Name = "MailServerUser"
        Me.MailServerUser.PreventEnterBeep = True
        Me.MailServerUser.Size = New System.Drawing.Size(220, 22)
        Me.MailServerUser.TabIndex = 5
        '
        'mailserverpasswordlabel
        '
        '
        '
        '
        Me.mailserverpasswordlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserverpasswordlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverpasswordlabel.Location = New System.Drawing.Point(319, 33)
        Me.mailserverpasswordlabel.Name = "mailserverpasswordlabel"
        Me.mailserverpasswordlabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserverpasswordlabel.TabIndex = 7
        Me.mailserverpasswordlabel.Tag = "MAILSERVERPASSWORDLABEL"
        Me.mailserverpasswordlabel.Text = "password"
        '
        'MailServerPassword
        '
        Me.MailServerPassword.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MailServerPassword.Border.Class = "TextBoxBorder"
        Me.MailServerPassword.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerPassword.DisabledBackColor = System.Drawing.Color.White
        Me.MailServerPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerPassword.ForeColor = System.Drawing.Color.Black
        Me.MailServerPassword.Location = New System.Drawing.Point(409, 33)
        Me.MailServerPassword.Name = "MailServerPassword"
        Me.MailServerPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.MailServerPassword.PreventEnterBeep = True
        Me.MailServerPassword.Size = New System.Drawing.Size(144, 22)
        Me.MailServerPassword.TabIndex = 5
        '
        'mailserverdomainlabel
        '
        '
        '
        '
        Me.mailserverdomainlabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.mailserverdomainlabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mailserverdomainlabel.Location = New System.Drawing.Point(559, 33)
        Me.mailserverdomainlabel.Name = "mailserverdomainlabel"
        Me.mailserverdomainlabel.Size = New System.Drawing.Size(84, 24)
        Me.mailserverdomainlabel.TabIndex = 9
        Me.mailserverdomainlabel.Tag = "MAILSERVERDOMAINLABEL"
        Me.mailserverdomainlabel.Text = "domain"
        '
        'MailServerDomain
        '
        Me.MailServerDomain.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MailServerDomain.Border.Class = "TextBoxBorder"
        Me.MailServerDomain.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MailServerDomain.DisabledBackColor = System.Drawing.Color.White
        Me.MailServerDomain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MailServerDomain.ForeColor = System.Drawing.Color.Black
        Me.MailServerDomain.Location = New System.Drawing.Point(649, 33)
        Me.MailServerDomain.Name = "MailServerDomain"
        Me.MailServerDomain.PreventEnterBeep = True
        Me.MailServerDomain.Size = New System.Drawing.Size(102, 22)
        Me.MailServerDomain.TabIndex = 6
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 250
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 250
        Me.ToolTip1.ReshowDelay = 50
        '
        'FrmAlarm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(784, 522)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainLayout)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FrmAlarm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "alarm configuration"
        Me.MainLayout.ResumeLayout(False)
        Me.commandlayout.ResumeLayout(False)
        Me.ConditionGroup.ResumeLayout(False)
        Me.CpditionLayout.ResumeLayout(False)
        Me.ResultGroup.ResumeLayout(False)
        Me.FormulaGroup.ResumeLayout(False)
        Me.IntervalsGroup.ResumeLayout(False)
        Me.IntervalsLayout.ResumeLayout(False)
        CType(Me.AlarmStatusNotificationInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OkStatusNotificationInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusCheckInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MailGroup.ResumeLayout(False)
        Me.maillayout.ResumeLayout(False)
        Me.mailtitlelayout.ResumeLayout(False)
        Me.mailtitlelayout.PerformLayout()
        Me.mailparametersandrecipientslayout.ResumeLayout(False)
        Me.MailServerParametersGroup.ResumeLayout(False)
        Me.mailserverparameterslayout.ResumeLayout(False)
        CType(Me.MailServerPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ConditionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CpditionLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ResultGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Result As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents FormulaGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Formula As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents IntervalsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IntervalsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReadIntervalLabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents OkIntervalLabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents AlarmIntervalLabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents AlarmStatusNotificationInterval As DevComponents.Editors.IntegerInput
    Friend WithEvents OkStatusNotificationInterval As DevComponents.Editors.IntegerInput
    Friend WithEvents StatusCheckInterval As DevComponents.Editors.IntegerInput
    Friend WithEvents MailGroup As System.Windows.Forms.GroupBox
    Friend WithEvents maillayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents mailtitlelayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents mailsubjectlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailSubject As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailparametersandrecipientslayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MailServerParametersGroup As System.Windows.Forms.GroupBox
    Friend WithEvents mailserverparameterslayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents mailserverhostlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailServerHost As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailserverportlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents commandlayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents MailServerPort As DevComponents.Editors.IntegerInput
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Recipients As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailrecipientslabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents attachedscreenshotlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents IncludeScreenShot As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mailserveruserlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailServerUser As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailserverpasswordlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailServerPassword As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailserverdomainlabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailServerDomain As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents mailserverenablessllabel As DevComponents.DotNetBar.LabelX
    Friend WithEvents MailServerEnableSSL As DevComponents.DotNetBar.Controls.CheckBoxX
End Class
End Namespace
