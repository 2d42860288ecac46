Namespace Asap3
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetCom
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSetCom))
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelloComandi = New System.Windows.Forms.Panel()
        Me.SettingsPanel = New System.Windows.Forms.Panel()
        Me.CalibrationEnabled = New System.Windows.Forms.CheckBox()
        Me.CommunicationMethod = New System.Windows.Forms.GroupBox()
        Me.serialcomtypeAsap = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TCPPORTASAP = New System.Windows.Forms.TextBox()
        Me.LabelTCPPortAsap = New System.Windows.Forms.Label()
        Me.ASAPCOMCONTAINER = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ListaCOM_ASAP = New System.Windows.Forms.ListBox()
        Me.frame5 = New System.Windows.Forms.GroupBox()
        Me.BaudRateASAP_5 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_4 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_3 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_2 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_1 = New System.Windows.Forms.RadioButton()
        Me.BaudRateASAP_0 = New System.Windows.Forms.RadioButton()
        Me.tcptypeAsap = New System.Windows.Forms.RadioButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PanelloComandi.SuspendLayout()
        Me.SettingsPanel.SuspendLayout()
        Me.CommunicationMethod.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.ASAPCOMCONTAINER.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.frame5.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(542, 0)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(177, 42)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Tag = "CMD0"
        Me.ButtonOk.Text = "o"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(752, 0)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(177, 42)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Tag = "CMD1"
        Me.ButtonCancel.Text = "c"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PanelloComandi, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SettingsPanel, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(951, 602)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PanelloComandi
        '
        Me.PanelloComandi.Controls.Add(Me.ButtonCancel)
        Me.PanelloComandi.Controls.Add(Me.ButtonOk)
        Me.PanelloComandi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelloComandi.Location = New System.Drawing.Point(4, 548)
        Me.PanelloComandi.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PanelloComandi.Name = "PanelloComandi"
        Me.PanelloComandi.Size = New System.Drawing.Size(943, 50)
        Me.PanelloComandi.TabIndex = 4
        '
        'SettingsPanel
        '
        Me.SettingsPanel.BackColor = System.Drawing.Color.White
        Me.SettingsPanel.Controls.Add(Me.CalibrationEnabled)
        Me.SettingsPanel.Controls.Add(Me.CommunicationMethod)
        Me.SettingsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SettingsPanel.Location = New System.Drawing.Point(4, 4)
        Me.SettingsPanel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.SettingsPanel.Name = "SettingsPanel"
        Me.SettingsPanel.Size = New System.Drawing.Size(943, 536)
        Me.SettingsPanel.TabIndex = 5
        '
        'CalibrationEnabled
        '
        Me.CalibrationEnabled.AutoSize = True
        Me.CalibrationEnabled.Location = New System.Drawing.Point(16, 478)
        Me.CalibrationEnabled.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CalibrationEnabled.Name = "CalibrationEnabled"
        Me.CalibrationEnabled.Size = New System.Drawing.Size(168, 24)
        Me.CalibrationEnabled.TabIndex = 9
        Me.CalibrationEnabled.Tag = "CalibrationEnabled"
        Me.CalibrationEnabled.Text = "calibration enabled"
        Me.CalibrationEnabled.UseVisualStyleBackColor = True
        Me.CalibrationEnabled.Visible = False
        '
        'CommunicationMethod
        '
        Me.CommunicationMethod.Controls.Add(Me.serialcomtypeAsap)
        Me.CommunicationMethod.Controls.Add(Me.GroupBox3)
        Me.CommunicationMethod.Controls.Add(Me.ASAPCOMCONTAINER)
        Me.CommunicationMethod.Controls.Add(Me.tcptypeAsap)
        Me.CommunicationMethod.Location = New System.Drawing.Point(15, 14)
        Me.CommunicationMethod.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CommunicationMethod.Name = "CommunicationMethod"
        Me.CommunicationMethod.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CommunicationMethod.Size = New System.Drawing.Size(914, 436)
        Me.CommunicationMethod.TabIndex = 8
        Me.CommunicationMethod.TabStop = False
        Me.CommunicationMethod.Tag = "CommunicationMethod"
        Me.CommunicationMethod.Text = "communication method"
        '
        'serialcomtypeAsap
        '
        Me.serialcomtypeAsap.AutoSize = True
        Me.serialcomtypeAsap.Checked = True
        Me.serialcomtypeAsap.Location = New System.Drawing.Point(22, 60)
        Me.serialcomtypeAsap.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.serialcomtypeAsap.Name = "serialcomtypeAsap"
        Me.serialcomtypeAsap.Size = New System.Drawing.Size(99, 24)
        Me.serialcomtypeAsap.TabIndex = 4
        Me.serialcomtypeAsap.TabStop = True
        Me.serialcomtypeAsap.Tag = "SerialPort"
        Me.serialcomtypeAsap.Text = "serialport"
        Me.serialcomtypeAsap.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TCPPORTASAP)
        Me.GroupBox3.Controls.Add(Me.LabelTCPPortAsap)
        Me.GroupBox3.Location = New System.Drawing.Point(256, 364)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(639, 58)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        '
        'TCPPORTASAP
        '
        Me.TCPPORTASAP.Location = New System.Drawing.Point(414, 18)
        Me.TCPPORTASAP.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TCPPORTASAP.Name = "TCPPORTASAP"
        Me.TCPPORTASAP.Size = New System.Drawing.Size(214, 26)
        Me.TCPPORTASAP.TabIndex = 1
        '
        'LabelTCPPortAsap
        '
        Me.LabelTCPPortAsap.Location = New System.Drawing.Point(15, 18)
        Me.LabelTCPPortAsap.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LabelTCPPortAsap.Name = "LabelTCPPortAsap"
        Me.LabelTCPPortAsap.Size = New System.Drawing.Size(390, 32)
        Me.LabelTCPPortAsap.TabIndex = 0
        Me.LabelTCPPortAsap.Tag = "TCPPortLabel"
        Me.LabelTCPPortAsap.Text = "port:"
        Me.LabelTCPPortAsap.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ASAPCOMCONTAINER
        '
        Me.ASAPCOMCONTAINER.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ASAPCOMCONTAINER.Controls.Add(Me.GroupBox2)
        Me.ASAPCOMCONTAINER.Controls.Add(Me.frame5)
        Me.ASAPCOMCONTAINER.Location = New System.Drawing.Point(238, 28)
        Me.ASAPCOMCONTAINER.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ASAPCOMCONTAINER.Name = "ASAPCOMCONTAINER"
        Me.ASAPCOMCONTAINER.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ASAPCOMCONTAINER.Size = New System.Drawing.Size(666, 318)
        Me.ASAPCOMCONTAINER.TabIndex = 5
        Me.ASAPCOMCONTAINER.TabStop = False
        Me.ASAPCOMCONTAINER.Tag = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ListaCOM_ASAP)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 27)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(414, 280)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "FRAME1"
        Me.GroupBox2.Text = "f1"
        '
        'ListaCOM_ASAP
        '
        Me.ListaCOM_ASAP.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListaCOM_ASAP.FormattingEnabled = True
        Me.ListaCOM_ASAP.ItemHeight = 20
        Me.ListaCOM_ASAP.Location = New System.Drawing.Point(9, 33)
        Me.ListaCOM_ASAP.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ListaCOM_ASAP.Name = "ListaCOM_ASAP"
        Me.ListaCOM_ASAP.Size = New System.Drawing.Size(394, 204)
        Me.ListaCOM_ASAP.Sorted = True
        Me.ListaCOM_ASAP.TabIndex = 0
        '
        'frame5
        '
        Me.frame5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frame5.Controls.Add(Me.BaudRateASAP_5)
        Me.frame5.Controls.Add(Me.BaudRateASAP_4)
        Me.frame5.Controls.Add(Me.BaudRateASAP_3)
        Me.frame5.Controls.Add(Me.BaudRateASAP_2)
        Me.frame5.Controls.Add(Me.BaudRateASAP_1)
        Me.frame5.Controls.Add(Me.BaudRateASAP_0)
        Me.frame5.Location = New System.Drawing.Point(432, 27)
        Me.frame5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.frame5.Name = "frame5"
        Me.frame5.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.frame5.Size = New System.Drawing.Size(225, 280)
        Me.frame5.TabIndex = 2
        Me.frame5.TabStop = False
        Me.frame5.Tag = "FRAME5"
        Me.frame5.Text = "f5"
        '
        'BaudRateASAP_5
        '
        Me.BaudRateASAP_5.AutoSize = True
        Me.BaudRateASAP_5.Location = New System.Drawing.Point(9, 198)
        Me.BaudRateASAP_5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_5.Name = "BaudRateASAP_5"
        Me.BaudRateASAP_5.Size = New System.Drawing.Size(88, 24)
        Me.BaudRateASAP_5.TabIndex = 5
        Me.BaudRateASAP_5.TabStop = True
        Me.BaudRateASAP_5.Text = "115200"
        Me.BaudRateASAP_5.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_4
        '
        Me.BaudRateASAP_4.AutoSize = True
        Me.BaudRateASAP_4.Location = New System.Drawing.Point(9, 165)
        Me.BaudRateASAP_4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_4.Name = "BaudRateASAP_4"
        Me.BaudRateASAP_4.Size = New System.Drawing.Size(79, 24)
        Me.BaudRateASAP_4.TabIndex = 4
        Me.BaudRateASAP_4.TabStop = True
        Me.BaudRateASAP_4.Text = "57600"
        Me.BaudRateASAP_4.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_3
        '
        Me.BaudRateASAP_3.AutoSize = True
        Me.BaudRateASAP_3.Location = New System.Drawing.Point(9, 129)
        Me.BaudRateASAP_3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_3.Name = "BaudRateASAP_3"
        Me.BaudRateASAP_3.Size = New System.Drawing.Size(79, 24)
        Me.BaudRateASAP_3.TabIndex = 3
        Me.BaudRateASAP_3.TabStop = True
        Me.BaudRateASAP_3.Text = "38400"
        Me.BaudRateASAP_3.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_2
        '
        Me.BaudRateASAP_2.AutoSize = True
        Me.BaudRateASAP_2.Location = New System.Drawing.Point(9, 96)
        Me.BaudRateASAP_2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_2.Name = "BaudRateASAP_2"
        Me.BaudRateASAP_2.Size = New System.Drawing.Size(79, 24)
        Me.BaudRateASAP_2.TabIndex = 2
        Me.BaudRateASAP_2.TabStop = True
        Me.BaudRateASAP_2.Text = "28800"
        Me.BaudRateASAP_2.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_1
        '
        Me.BaudRateASAP_1.AutoSize = True
        Me.BaudRateASAP_1.Location = New System.Drawing.Point(9, 63)
        Me.BaudRateASAP_1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_1.Name = "BaudRateASAP_1"
        Me.BaudRateASAP_1.Size = New System.Drawing.Size(79, 24)
        Me.BaudRateASAP_1.TabIndex = 1
        Me.BaudRateASAP_1.TabStop = True
        Me.BaudRateASAP_1.Text = "19200"
        Me.BaudRateASAP_1.UseVisualStyleBackColor = True
        '
        'BaudRateASAP_0
        '
        Me.BaudRateASAP_0.AutoSize = True
        Me.BaudRateASAP_0.Location = New System.Drawing.Point(9, 27)
        Me.BaudRateASAP_0.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BaudRateASAP_0.Name = "BaudRateASAP_0"
        Me.BaudRateASAP_0.Size = New System.Drawing.Size(70, 24)
        Me.BaudRateASAP_0.TabIndex = 0
        Me.BaudRateASAP_0.TabStop = True
        Me.BaudRateASAP_0.Text = "9600"
        Me.BaudRateASAP_0.UseVisualStyleBackColor = True
        '
        'tcptypeAsap
        '
        Me.tcptypeAsap.AutoSize = True
        Me.tcptypeAsap.Location = New System.Drawing.Point(22, 388)
        Me.tcptypeAsap.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tcptypeAsap.Name = "tcptypeAsap"
        Me.tcptypeAsap.Size = New System.Drawing.Size(56, 24)
        Me.tcptypeAsap.TabIndex = 6
        Me.tcptypeAsap.Tag = "Tcp"
        Me.tcptypeAsap.Text = "tcp"
        Me.tcptypeAsap.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'FrmSetCom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(951, 602)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "FrmSetCom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "TAB0"
        Me.Text = "frmSetCom"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.PanelloComandi.ResumeLayout(False)
        Me.SettingsPanel.ResumeLayout(False)
        Me.SettingsPanel.PerformLayout()
        Me.CommunicationMethod.ResumeLayout(False)
        Me.CommunicationMethod.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ASAPCOMCONTAINER.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.frame5.ResumeLayout(False)
        Me.frame5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonOk As Windows.Forms.Button
    Friend WithEvents ButtonCancel As Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelloComandi As Windows.Forms.Panel
    Friend WithEvents Timer1 As Windows.Forms.Timer
    Friend WithEvents SettingsPanel As Windows.Forms.Panel
    Friend WithEvents GroupBox3 As Windows.Forms.GroupBox
    Friend WithEvents TCPPORTASAP As Windows.Forms.TextBox
    Friend WithEvents LabelTCPPortAsap As Windows.Forms.Label
    Friend WithEvents tcptypeAsap As Windows.Forms.RadioButton
    Friend WithEvents serialcomtypeAsap As Windows.Forms.RadioButton
    Friend WithEvents ASAPCOMCONTAINER As Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As Windows.Forms.GroupBox
    Friend WithEvents ListaCOM_ASAP As Windows.Forms.ListBox
    Friend WithEvents frame5 As Windows.Forms.GroupBox
    Friend WithEvents BaudRateASAP_5 As Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_4 As Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_3 As Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_2 As Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_1 As Windows.Forms.RadioButton
    Friend WithEvents BaudRateASAP_0 As Windows.Forms.RadioButton
    Friend WithEvents CalibrationEnabled As Windows.Forms.CheckBox
    Friend WithEvents CommunicationMethod As Windows.Forms.GroupBox
End Class
End Namespace
