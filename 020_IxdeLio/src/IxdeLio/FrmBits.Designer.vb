Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBits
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBits))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.LabelX31 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX30 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX29 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX28 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX27 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX26 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX25 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX24 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX23 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX22 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX21 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX20 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX18 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX17 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX16 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX15 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX14 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX13 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX12 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX11 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX10 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX9 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX8 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.HEX7 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX6 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX5 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX4 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX3 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX2 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX1 = New DevComponents.DotNetBar.PanelEx()
        Me.HEX0 = New DevComponents.DotNetBar.PanelEx()
        Me.X00 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X01 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X02 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X03 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X04 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X05 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X06 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X07 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X08 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X09 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X10 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X11 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X12 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X13 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X14 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X15 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X16 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X17 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X18 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X19 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X20 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X21 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X22 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X23 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X24 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X25 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X26 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X27 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.X28 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX1 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX2 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX3 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX4 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX5 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX6 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.CheckBoxX7 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.MainTimerAsTimersTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(677, 125)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(236, 48)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(115, 42)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Cancel_Button.Location = New System.Drawing.Point(121, 3)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(115, 42)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'LabelX31
        '
        Me.LabelX31.AutoSize = True
        '
        '
        '
        Me.LabelX31.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX31.Location = New System.Drawing.Point(897, 31)
        Me.LabelX31.Name = "LabelX31"
        Me.LabelX31.Size = New System.Drawing.Size(9, 15)
        Me.LabelX31.TabIndex = 130
        Me.LabelX31.Text = "0"
        Me.LabelX31.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX30
        '
        Me.LabelX30.AutoSize = True
        '
        '
        '
        Me.LabelX30.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX30.Location = New System.Drawing.Point(875, 31)
        Me.LabelX30.Name = "LabelX30"
        Me.LabelX30.Size = New System.Drawing.Size(9, 15)
        Me.LabelX30.TabIndex = 129
        Me.LabelX30.Text = "1"
        Me.LabelX30.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX29
        '
        Me.LabelX29.AutoSize = True
        '
        '
        '
        Me.LabelX29.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX29.Location = New System.Drawing.Point(853, 31)
        Me.LabelX29.Name = "LabelX29"
        Me.LabelX29.Size = New System.Drawing.Size(9, 15)
        Me.LabelX29.TabIndex = 128
        Me.LabelX29.Text = "2"
        Me.LabelX29.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX28
        '
        Me.LabelX28.AutoSize = True
        '
        '
        '
        Me.LabelX28.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX28.Location = New System.Drawing.Point(831, 31)
        Me.LabelX28.Name = "LabelX28"
        Me.LabelX28.Size = New System.Drawing.Size(9, 15)
        Me.LabelX28.TabIndex = 127
        Me.LabelX28.Text = "3"
        Me.LabelX28.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX27
        '
        Me.LabelX27.AutoSize = True
        '
        '
        '
        Me.LabelX27.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX27.Location = New System.Drawing.Point(787, 31)
        Me.LabelX27.Name = "LabelX27"
        Me.LabelX27.Size = New System.Drawing.Size(9, 15)
        Me.LabelX27.TabIndex = 126
        Me.LabelX27.Text = "4"
        Me.LabelX27.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX26
        '
        Me.LabelX26.AutoSize = True
        '
        '
        '
        Me.LabelX26.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX26.Location = New System.Drawing.Point(765, 31)
        Me.LabelX26.Name = "LabelX26"
        Me.LabelX26.Size = New System.Drawing.Size(9, 15)
        Me.LabelX26.TabIndex = 125
        Me.LabelX26.Text = "5"
        Me.LabelX26.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX25
        '
        Me.LabelX25.AutoSize = True
        '
        '
        '
        Me.LabelX25.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX25.Location = New System.Drawing.Point(743, 31)
        Me.LabelX25.Name = "LabelX25"
        Me.LabelX25.Size = New System.Drawing.Size(9, 15)
        Me.LabelX25.TabIndex = 124
        Me.LabelX25.Text = "6"
        Me.LabelX25.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX24
        '
        Me.LabelX24.AutoSize = True
        '
        '
        '
        Me.LabelX24.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX24.Location = New System.Drawing.Point(721, 31)
        Me.LabelX24.Name = "LabelX24"
        Me.LabelX24.Size = New System.Drawing.Size(9, 15)
        Me.LabelX24.TabIndex = 123
        Me.LabelX24.Text = "7"
        Me.LabelX24.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX23
        '
        Me.LabelX23.AutoSize = True
        '
        '
        '
        Me.LabelX23.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX23.Location = New System.Drawing.Point(677, 31)
        Me.LabelX23.Name = "LabelX23"
        Me.LabelX23.Size = New System.Drawing.Size(9, 15)
        Me.LabelX23.TabIndex = 122
        Me.LabelX23.Text = "8"
        Me.LabelX23.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX22
        '
        Me.LabelX22.AutoSize = True
        '
        '
        '
        Me.LabelX22.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX22.Location = New System.Drawing.Point(655, 31)
        Me.LabelX22.Name = "LabelX22"
        Me.LabelX22.Size = New System.Drawing.Size(9, 15)
        Me.LabelX22.TabIndex = 121
        Me.LabelX22.Text = "9"
        Me.LabelX22.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX21
        '
        Me.LabelX21.AutoSize = True
        '
        '
        '
        Me.LabelX21.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX21.Location = New System.Drawing.Point(633, 31)
        Me.LabelX21.Name = "LabelX21"
        Me.LabelX21.Size = New System.Drawing.Size(15, 15)
        Me.LabelX21.TabIndex = 120
        Me.LabelX21.Text = "10"
        Me.LabelX21.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX20
        '
        Me.LabelX20.AutoSize = True
        '
        '
        '
        Me.LabelX20.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX20.Location = New System.Drawing.Point(571, 31)
        Me.LabelX20.Name = "LabelX20"
        Me.LabelX20.Size = New System.Drawing.Size(15, 15)
        Me.LabelX20.TabIndex = 119
        Me.LabelX20.Text = "11"
        Me.LabelX20.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX18
        '
        Me.LabelX18.AutoSize = True
        '
        '
        '
        Me.LabelX18.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX18.Location = New System.Drawing.Point(527, 31)
        Me.LabelX18.Name = "LabelX18"
        Me.LabelX18.Size = New System.Drawing.Size(15, 15)
        Me.LabelX18.TabIndex = 118
        Me.LabelX18.Text = "12"
        Me.LabelX18.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX17
        '
        Me.LabelX17.AutoSize = True
        '
        '
        '
        Me.LabelX17.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX17.Location = New System.Drawing.Point(505, 31)
        Me.LabelX17.Name = "LabelX17"
        Me.LabelX17.Size = New System.Drawing.Size(15, 15)
        Me.LabelX17.TabIndex = 117
        Me.LabelX17.Text = "13"
        Me.LabelX17.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX16
        '
        Me.LabelX16.AutoSize = True
        '
        '
        '
        Me.LabelX16.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX16.Location = New System.Drawing.Point(483, 31)
        Me.LabelX16.Name = "LabelX16"
        Me.LabelX16.Size = New System.Drawing.Size(15, 15)
        Me.LabelX16.TabIndex = 116
        Me.LabelX16.Text = "14"
        Me.LabelX16.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX15
        '
        Me.LabelX15.AutoSize = True
        '
        '
        '
        Me.LabelX15.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX15.Location = New System.Drawing.Point(461, 31)
        Me.LabelX15.Name = "LabelX15"
        Me.LabelX15.Size = New System.Drawing.Size(15, 15)
        Me.LabelX15.TabIndex = 115
        Me.LabelX15.Text = "15"
        Me.LabelX15.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX14
        '
        Me.LabelX14.AutoSize = True
        '
        '
        '
        Me.LabelX14.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX14.Location = New System.Drawing.Point(417, 31)
        Me.LabelX14.Name = "LabelX14"
        Me.LabelX14.Size = New System.Drawing.Size(15, 15)
        Me.LabelX14.TabIndex = 114
        Me.LabelX14.Text = "16"
        Me.LabelX14.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX13
        '
        Me.LabelX13.AutoSize = True
        '
        '
        '
        Me.LabelX13.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX13.Location = New System.Drawing.Point(395, 31)
        Me.LabelX13.Name = "LabelX13"
        Me.LabelX13.Size = New System.Drawing.Size(15, 15)
        Me.LabelX13.TabIndex = 113
        Me.LabelX13.Text = "17"
        Me.LabelX13.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX12
        '
        Me.LabelX12.AutoSize = True
        '
        '
        '
        Me.LabelX12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX12.Location = New System.Drawing.Point(373, 31)
        Me.LabelX12.Name = "LabelX12"
        Me.LabelX12.Size = New System.Drawing.Size(15, 15)
        Me.LabelX12.TabIndex = 112
        Me.LabelX12.Text = "18"
        Me.LabelX12.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX11
        '
        Me.LabelX11.AutoSize = True
        '
        '
        '
        Me.LabelX11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX11.Location = New System.Drawing.Point(351, 31)
        Me.LabelX11.Name = "LabelX11"
        Me.LabelX11.Size = New System.Drawing.Size(15, 15)
        Me.LabelX11.TabIndex = 111
        Me.LabelX11.Text = "19"
        Me.LabelX11.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX10
        '
        Me.LabelX10.AutoSize = True
        '
        '
        '
        Me.LabelX10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX10.Location = New System.Drawing.Point(307, 31)
        Me.LabelX10.Name = "LabelX10"
        Me.LabelX10.Size = New System.Drawing.Size(15, 15)
        Me.LabelX10.TabIndex = 110
        Me.LabelX10.Text = "20"
        Me.LabelX10.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX9
        '
        Me.LabelX9.AutoSize = True
        '
        '
        '
        Me.LabelX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX9.Location = New System.Drawing.Point(285, 31)
        Me.LabelX9.Name = "LabelX9"
        Me.LabelX9.Size = New System.Drawing.Size(15, 15)
        Me.LabelX9.TabIndex = 109
        Me.LabelX9.Text = "21"
        Me.LabelX9.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX8
        '
        Me.LabelX8.AutoSize = True
        '
        '
        '
        Me.LabelX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX8.Location = New System.Drawing.Point(263, 31)
        Me.LabelX8.Name = "LabelX8"
        Me.LabelX8.Size = New System.Drawing.Size(15, 15)
        Me.LabelX8.TabIndex = 108
        Me.LabelX8.Text = "22"
        Me.LabelX8.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX7
        '
        Me.LabelX7.AutoSize = True
        '
        '
        '
        Me.LabelX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX7.Location = New System.Drawing.Point(241, 31)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(15, 15)
        Me.LabelX7.TabIndex = 107
        Me.LabelX7.Text = "23"
        Me.LabelX7.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX6
        '
        Me.LabelX6.AutoSize = True
        '
        '
        '
        Me.LabelX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX6.Location = New System.Drawing.Point(197, 31)
        Me.LabelX6.Name = "LabelX6"
        Me.LabelX6.Size = New System.Drawing.Size(15, 15)
        Me.LabelX6.TabIndex = 106
        Me.LabelX6.Text = "24"
        Me.LabelX6.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        '
        '
        '
        Me.LabelX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX5.Location = New System.Drawing.Point(175, 31)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(15, 15)
        Me.LabelX5.TabIndex = 105
        Me.LabelX5.Text = "25"
        Me.LabelX5.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        '
        '
        '
        Me.LabelX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX4.Location = New System.Drawing.Point(153, 31)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(15, 15)
        Me.LabelX4.TabIndex = 104
        Me.LabelX4.Text = "26"
        Me.LabelX4.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX3
        '
        Me.LabelX3.AutoSize = True
        '
        '
        '
        Me.LabelX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX3.Location = New System.Drawing.Point(131, 31)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(15, 15)
        Me.LabelX3.TabIndex = 103
        Me.LabelX3.Text = "27"
        Me.LabelX3.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        '
        '
        '
        Me.LabelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX2.Location = New System.Drawing.Point(87, 31)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(15, 15)
        Me.LabelX2.TabIndex = 102
        Me.LabelX2.Text = "28"
        Me.LabelX2.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'HEX7
        '
        Me.HEX7.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX7.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX7.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX7.Location = New System.Drawing.Point(21, 77)
        Me.HEX7.Name = "HEX7"
        Me.HEX7.Size = New System.Drawing.Size(82, 37)
        Me.HEX7.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX7.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX7.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX7.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX7.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX7.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX7.Style.GradientAngle = 90
        Me.HEX7.TabIndex = 98
        Me.HEX7.Text = "0"
        '
        'HEX6
        '
        Me.HEX6.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX6.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX6.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX6.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX6.Location = New System.Drawing.Point(131, 77)
        Me.HEX6.Name = "HEX6"
        Me.HEX6.Size = New System.Drawing.Size(82, 37)
        Me.HEX6.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX6.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX6.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX6.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX6.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX6.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX6.Style.GradientAngle = 90
        Me.HEX6.TabIndex = 99
        Me.HEX6.Text = "0"
        '
        'HEX5
        '
        Me.HEX5.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX5.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX5.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX5.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX5.Location = New System.Drawing.Point(241, 77)
        Me.HEX5.Name = "HEX5"
        Me.HEX5.Size = New System.Drawing.Size(82, 37)
        Me.HEX5.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX5.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX5.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX5.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX5.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX5.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX5.Style.GradientAngle = 90
        Me.HEX5.TabIndex = 96
        Me.HEX5.Text = "0"
        '
        'HEX4
        '
        Me.HEX4.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX4.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX4.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX4.Location = New System.Drawing.Point(351, 77)
        Me.HEX4.Name = "HEX4"
        Me.HEX4.Size = New System.Drawing.Size(82, 37)
        Me.HEX4.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX4.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX4.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX4.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX4.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX4.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX4.Style.GradientAngle = 90
        Me.HEX4.TabIndex = 97
        Me.HEX4.Text = "0"
        '
        'HEX3
        '
        Me.HEX3.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX3.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX3.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX3.Location = New System.Drawing.Point(461, 77)
        Me.HEX3.Name = "HEX3"
        Me.HEX3.Size = New System.Drawing.Size(82, 37)
        Me.HEX3.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX3.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX3.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX3.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX3.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX3.Style.GradientAngle = 90
        Me.HEX3.TabIndex = 101
        Me.HEX3.Text = "0"
        '
        'HEX2
        '
        Me.HEX2.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX2.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX2.Location = New System.Drawing.Point(571, 77)
        Me.HEX2.Name = "HEX2"
        Me.HEX2.Size = New System.Drawing.Size(122, 37)
        Me.HEX2.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX2.Style.GradientAngle = 90
        Me.HEX2.TabIndex = 100
        Me.HEX2.Text = "0"
        '
        'HEX1
        '
        Me.HEX1.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX1.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX1.Location = New System.Drawing.Point(721, 77)
        Me.HEX1.Name = "HEX1"
        Me.HEX1.Size = New System.Drawing.Size(82, 37)
        Me.HEX1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX1.Style.GradientAngle = 90
        Me.HEX1.TabIndex = 95
        Me.HEX1.Text = "0"
        '
        'HEX0
        '
        Me.HEX0.CanvasColor = System.Drawing.SystemColors.Control
        Me.HEX0.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014
        Me.HEX0.DisabledBackColor = System.Drawing.Color.Empty
        Me.HEX0.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HEX0.Location = New System.Drawing.Point(831, 77)
        Me.HEX0.Name = "HEX0"
        Me.HEX0.Size = New System.Drawing.Size(82, 37)
        Me.HEX0.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.HEX0.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.HEX0.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.HEX0.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.HEX0.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.HEX0.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.HEX0.Style.GradientAngle = 90
        Me.HEX0.TabIndex = 94
        Me.HEX0.Text = "0"
        '
        'X00
        '
        '
        '
        '
        Me.X00.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X00.Enabled = False
        Me.X00.Location = New System.Drawing.Point(897, 53)
        Me.X00.Name = "X00"
        Me.X00.Size = New System.Drawing.Size(16, 16)
        Me.X00.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X00.TabIndex = 93
        '
        'X01
        '
        '
        '
        '
        Me.X01.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X01.Enabled = False
        Me.X01.Location = New System.Drawing.Point(875, 53)
        Me.X01.Name = "X01"
        Me.X01.Size = New System.Drawing.Size(16, 16)
        Me.X01.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X01.TabIndex = 92
        '
        'X02
        '
        '
        '
        '
        Me.X02.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X02.Enabled = False
        Me.X02.Location = New System.Drawing.Point(853, 53)
        Me.X02.Name = "X02"
        Me.X02.Size = New System.Drawing.Size(16, 16)
        Me.X02.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X02.TabIndex = 91
        '
        'X03
        '
        '
        '
        '
        Me.X03.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X03.Enabled = False
        Me.X03.Location = New System.Drawing.Point(831, 53)
        Me.X03.Name = "X03"
        Me.X03.Size = New System.Drawing.Size(16, 16)
        Me.X03.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X03.TabIndex = 90
        '
        'X04
        '
        '
        '
        '
        Me.X04.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X04.Enabled = False
        Me.X04.Location = New System.Drawing.Point(787, 53)
        Me.X04.Name = "X04"
        Me.X04.Size = New System.Drawing.Size(16, 16)
        Me.X04.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X04.TabIndex = 89
        '
        'X05
        '
        '
        '
        '
        Me.X05.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X05.Enabled = False
        Me.X05.Location = New System.Drawing.Point(765, 53)
        Me.X05.Name = "X05"
        Me.X05.Size = New System.Drawing.Size(16, 16)
        Me.X05.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X05.TabIndex = 88
        '
        'X06
        '
        '
        '
        '
        Me.X06.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X06.Enabled = False
        Me.X06.Location = New System.Drawing.Point(743, 53)
        Me.X06.Name = "X06"
        Me.X06.Size = New System.Drawing.Size(16, 16)
        Me.X06.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X06.TabIndex = 87
        '
        'X07
        '
        '
        '
        '
        Me.X07.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X07.Enabled = False
        Me.X07.Location = New System.Drawing.Point(721, 53)
        Me.X07.Name = "X07"
        Me.X07.Size = New System.Drawing.Size(16, 16)
        Me.X07.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X07.TabIndex = 86
        '
        'X08
        '
        '
        '
        '
        Me.X08.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X08.Enabled = False
        Me.X08.Location = New System.Drawing.Point(677, 53)
        Me.X08.Name = "X08"
        Me.X08.Size = New System.Drawing.Size(16, 16)
        Me.X08.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X08.TabIndex = 85
        '
        'X09
        '
        '
        '
        '
        Me.X09.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X09.Enabled = False
        Me.X09.Location = New System.Drawing.Point(655, 53)
        Me.X09.Name = "X09"
        Me.X09.Size = New System.Drawing.Size(16, 16)
        Me.X09.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X09.TabIndex = 84
        '
        'X10
        '
        '
        '
        '
        Me.X10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X10.Enabled = False
        Me.X10.Location = New System.Drawing.Point(633, 53)
        Me.X10.Name = "X10"
        Me.X10.Size = New System.Drawing.Size(16, 16)
        Me.X10.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.X10.TabIndex = 83
        '
        'X11
        '
        '
        '
        '
        Me.X11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X11.Location = New System.Drawing.Point(571, 53)
        Me.X11.Name = "X11"
        Me.X11.Size = New System.Drawing.Size(16, 16)
        Me.X11.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X11.TabIndex = 82
        '
        'X12
        '
        '
        '
        '
        Me.X12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X12.Location = New System.Drawing.Point(527, 53)
        Me.X12.Name = "X12"
        Me.X12.Size = New System.Drawing.Size(16, 16)
        Me.X12.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X12.TabIndex = 81
        '
        'X13
        '
        '
        '
        '
        Me.X13.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X13.Location = New System.Drawing.Point(505, 53)
        Me.X13.Name = "X13"
        Me.X13.Size = New System.Drawing.Size(16, 16)
        Me.X13.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X13.TabIndex = 80
        '
        'X14
        '
        '
        '
        '
        Me.X14.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X14.Location = New System.Drawing.Point(483, 53)
        Me.X14.Name = "X14"
        Me.X14.Size = New System.Drawing.Size(16, 16)
        Me.X14.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X14.TabIndex = 79
        '
        'X15
        '
        '
        '
        '
        Me.X15.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X15.Location = New System.Drawing.Point(461, 53)
        Me.X15.Name = "X15"
        Me.X15.Size = New System.Drawing.Size(16, 16)
        Me.X15.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X15.TabIndex = 78
        '
        'X16
        '
        '
        '
        '
        Me.X16.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X16.Location = New System.Drawing.Point(417, 53)
        Me.X16.Name = "X16"
        Me.X16.Size = New System.Drawing.Size(16, 16)
        Me.X16.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X16.TabIndex = 77
        '
        'X17
        '
        '
        '
        '
        Me.X17.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X17.Location = New System.Drawing.Point(395, 53)
        Me.X17.Name = "X17"
        Me.X17.Size = New System.Drawing.Size(16, 16)
        Me.X17.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X17.TabIndex = 76
        '
        'X18
        '
        '
        '
        '
        Me.X18.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X18.Location = New System.Drawing.Point(373, 53)
        Me.X18.Name = "X18"
        Me.X18.Size = New System.Drawing.Size(16, 16)
        Me.X18.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X18.TabIndex = 75
        '
        'X19
        '
        '
        '
        '
        Me.X19.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X19.Location = New System.Drawing.Point(351, 53)
        Me.X19.Name = "X19"
        Me.X19.Size = New System.Drawing.Size(16, 16)
        Me.X19.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X19.TabIndex = 74
        '
        'X20
        '
        '
        '
        '
        Me.X20.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X20.Location = New System.Drawing.Point(307, 53)
        Me.X20.Name = "X20"
        Me.X20.Size = New System.Drawing.Size(16, 16)
        Me.X20.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X20.TabIndex = 73
        '
        'X21
        '
        '
        '
        '
        Me.X21.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X21.Location = New System.Drawing.Point(285, 53)
        Me.X21.Name = "X21"
        Me.X21.Size = New System.Drawing.Size(16, 16)
        Me.X21.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X21.TabIndex = 72
        '
        'X22
        '
        '
        '
        '
        Me.X22.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X22.Location = New System.Drawing.Point(263, 53)
        Me.X22.Name = "X22"
        Me.X22.Size = New System.Drawing.Size(16, 16)
        Me.X22.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X22.TabIndex = 71
        '
        'X23
        '
        '
        '
        '
        Me.X23.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X23.Location = New System.Drawing.Point(241, 53)
        Me.X23.Name = "X23"
        Me.X23.Size = New System.Drawing.Size(16, 16)
        Me.X23.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X23.TabIndex = 70
        '
        'X24
        '
        '
        '
        '
        Me.X24.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X24.Location = New System.Drawing.Point(197, 53)
        Me.X24.Name = "X24"
        Me.X24.Size = New System.Drawing.Size(16, 16)
        Me.X24.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X24.TabIndex = 69
        '
        'X25
        '
        '
        '
        '
        Me.X25.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X25.Location = New System.Drawing.Point(175, 53)
        Me.X25.Name = "X25"
        Me.X25.Size = New System.Drawing.Size(16, 16)
        Me.X25.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X25.TabIndex = 68
        '
        'X26
        '
        '
        '
        '
        Me.X26.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X26.Location = New System.Drawing.Point(153, 53)
        Me.X26.Name = "X26"
        Me.X26.Size = New System.Drawing.Size(16, 16)
        Me.X26.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X26.TabIndex = 67
        '
        'X27
        '
        '
        '
        '
        Me.X27.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X27.Location = New System.Drawing.Point(131, 53)
        Me.X27.Name = "X27"
        Me.X27.Size = New System.Drawing.Size(16, 16)
        Me.X27.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X27.TabIndex = 66
        '
        'X28
        '
        '
        '
        '
        Me.X28.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.X28.Location = New System.Drawing.Point(87, 53)
        Me.X28.Name = "X28"
        Me.X28.Size = New System.Drawing.Size(16, 16)
        Me.X28.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.X28.TabIndex = 65
        '
        'CheckBoxX1
        '
        '
        '
        '
        Me.CheckBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX1.Location = New System.Drawing.Point(109, 77)
        Me.CheckBoxX1.Name = "CheckBoxX1"
        Me.CheckBoxX1.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX1.TabIndex = 131
        Me.CheckBoxX1.Visible = False
        '
        'CheckBoxX2
        '
        '
        '
        '
        Me.CheckBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX2.Location = New System.Drawing.Point(219, 77)
        Me.CheckBoxX2.Name = "CheckBoxX2"
        Me.CheckBoxX2.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX2.TabIndex = 132
        Me.CheckBoxX2.Visible = False
        '
        'CheckBoxX3
        '
        '
        '
        '
        Me.CheckBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX3.Location = New System.Drawing.Point(329, 77)
        Me.CheckBoxX3.Name = "CheckBoxX3"
        Me.CheckBoxX3.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX3.TabIndex = 133
        Me.CheckBoxX3.Visible = False
        '
        'CheckBoxX4
        '
        '
        '
        '
        Me.CheckBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX4.Location = New System.Drawing.Point(439, 77)
        Me.CheckBoxX4.Name = "CheckBoxX4"
        Me.CheckBoxX4.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX4.TabIndex = 134
        Me.CheckBoxX4.Visible = False
        '
        'CheckBoxX5
        '
        '
        '
        '
        Me.CheckBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX5.Location = New System.Drawing.Point(549, 77)
        Me.CheckBoxX5.Name = "CheckBoxX5"
        Me.CheckBoxX5.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX5.TabIndex = 135
        Me.CheckBoxX5.Visible = False
        '
        'CheckBoxX6
        '
        '
        '
        '
        Me.CheckBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX6.Location = New System.Drawing.Point(699, 77)
        Me.CheckBoxX6.Name = "CheckBoxX6"
        Me.CheckBoxX6.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX6.TabIndex = 136
        Me.CheckBoxX6.Visible = False
        '
        'CheckBoxX7
        '
        '
        '
        '
        Me.CheckBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.CheckBoxX7.Location = New System.Drawing.Point(809, 77)
        Me.CheckBoxX7.Name = "CheckBoxX7"
        Me.CheckBoxX7.Size = New System.Drawing.Size(16, 16)
        Me.CheckBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.CheckBoxX7.TabIndex = 137
        Me.CheckBoxX7.Visible = False
        '
        'MainTimerAsTimersTimer
        '
        Me.MainTimerAsTimersTimer.Interval = 500
        '
        'FrmBits
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(935, 175)
        Me.Controls.Add(Me.CheckBoxX7)
        Me.Controls.Add(Me.CheckBoxX6)
        Me.Controls.Add(Me.CheckBoxX5)
        Me.Controls.Add(Me.CheckBoxX4)
        Me.Controls.Add(Me.CheckBoxX3)
        Me.Controls.Add(Me.CheckBoxX2)
        Me.Controls.Add(Me.CheckBoxX1)
        Me.Controls.Add(Me.LabelX31)
        Me.Controls.Add(Me.LabelX30)
        Me.Controls.Add(Me.LabelX29)
        Me.Controls.Add(Me.LabelX28)
        Me.Controls.Add(Me.LabelX27)
        Me.Controls.Add(Me.LabelX26)
        Me.Controls.Add(Me.LabelX25)
        Me.Controls.Add(Me.LabelX24)
        Me.Controls.Add(Me.LabelX23)
        Me.Controls.Add(Me.LabelX22)
        Me.Controls.Add(Me.LabelX21)
        Me.Controls.Add(Me.LabelX20)
        Me.Controls.Add(Me.LabelX18)
        Me.Controls.Add(Me.LabelX17)
        Me.Controls.Add(Me.LabelX16)
        Me.Controls.Add(Me.LabelX15)
        Me.Controls.Add(Me.LabelX14)
        Me.Controls.Add(Me.LabelX13)
        Me.Controls.Add(Me.LabelX12)
        Me.Controls.Add(Me.LabelX11)
        Me.Controls.Add(Me.LabelX10)
        Me.Controls.Add(Me.LabelX9)
        Me.Controls.Add(Me.LabelX8)
        Me.Controls.Add(Me.LabelX7)
        Me.Controls.Add(Me.LabelX6)
        Me.Controls.Add(Me.LabelX5)
        Me.Controls.Add(Me.LabelX4)
        Me.Controls.Add(Me.LabelX3)
        Me.Controls.Add(Me.LabelX2)
        Me.Controls.Add(Me.HEX7)
        Me.Controls.Add(Me.HEX6)
        Me.Controls.Add(Me.HEX5)
        Me.Controls.Add(Me.HEX4)
        Me.Controls.Add(Me.HEX3)
        Me.Controls.Add(Me.HEX2)
        Me.Controls.Add(Me.HEX1)
        Me.Controls.Add(Me.HEX0)
        Me.Controls.Add(Me.X00)
        Me.Controls.Add(Me.X01)
        Me.Controls.Add(Me.X02)
        Me.Controls.Add(Me.X03)
        Me.Controls.Add(Me.X04)
        Me.Controls.Add(Me.X05)
        Me.Controls.Add(Me.X06)
        Me.Controls.Add(Me.X07)
        Me.Controls.Add(Me.X08)
        Me.Controls.Add(Me.X09)
        Me.Controls.Add(Me.X10)
        Me.Controls.Add(Me.X11)
        Me.Controls.Add(Me.X12)
        Me.Controls.Add(Me.X13)
        Me.Controls.Add(Me.X14)
        Me.Controls.Add(Me.X15)
        Me.Controls.Add(Me.X16)
        Me.Controls.Add(Me.X17)
        Me.Controls.Add(Me.X18)
        Me.Controls.Add(Me.X19)
        Me.Controls.Add(Me.X20)
        Me.Controls.Add(Me.X21)
        Me.Controls.Add(Me.X22)
        Me.Controls.Add(Me.X23)
        Me.Controls.Add(Me.X24)
        Me.Controls.Add(Me.X25)
        Me.Controls.Add(Me.X26)
        Me.Controls.Add(Me.X27)
        Me.Controls.Add(Me.X28)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmBits"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "18MSB"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LabelX31 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX30 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX29 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX28 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX27 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX26 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX25 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX24 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX23 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX22 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX21 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX20 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX18 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX17 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX16 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX15 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX14 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX13 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX12 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX11 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX10 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX9 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX8 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents HEX7 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX6 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX5 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX4 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX3 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX2 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents HEX0 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents X00 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X01 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X02 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X03 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X04 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X05 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X06 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X07 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X08 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X09 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X10 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X11 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X12 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X13 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X14 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X15 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X16 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X17 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X18 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X19 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X20 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X21 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X22 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X23 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X24 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X25 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X26 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X27 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents X28 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX1 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX2 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX3 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX4 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX5 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX6 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents CheckBoxX7 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents MainTimerAsTimersTimer As System.Windows.Forms.Timer
End Class
End Namespace
