Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar.SuperGrid

Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    Private _isSyncingControls As Boolean
    Private IsBusy As Boolean
    Private _isCellDirty As Boolean
    Private _modified As Boolean
    Private _controlWindow As VallaLin.CtrlWinClass
    Public extern_PropResizeMouseDownStatus As Boolean
    Public extern_PropResizeMouseDown_x As Integer
    Public WaitPlease As Boolean
    Private _formatApplied As Boolean
    Private GeneralGrid As DBDataGridView
    Private ScalingGrid As DBDataGridView
    Private ColorGrid As DBDataGridView
    Private BitGrid As DBDataGridView
    Private _gaugeGrid As DBDataGridView
    Private CalibrationGrid As DBDataGridView
    Private CommandGrid As DBDataGridView
    Private SliderGrid As DBDataGridView
    Private IsValidating As Boolean
    Private _isGridLoaded As Boolean

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProperties))
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Prop = New System.Windows.Forms.TabControl()
        Me.MainSettings = New System.Windows.Forms.TabPage()
        Me.Scaling = New System.Windows.Forms.TabPage()
        Me.Look = New System.Windows.Forms.TabPage()
        Me.Led = New System.Windows.Forms.TabPage()
        Me.Pot = New System.Windows.Forms.TabPage()
        Me.Command = New System.Windows.Forms.TabPage()
        Me.Gauge = New System.Windows.Forms.TabPage()
        Me.CustomSliderSettings = New System.Windows.Forms.TabPage()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.apply_command = New System.Windows.Forms.ToolStripMenuItem()
        Me.exit_Command = New System.Windows.Forms.ToolStripMenuItem()
        Me.MyFontDialog = New System.Windows.Forms.FontDialog()
        Me.MyColorDialog = New System.Windows.Forms.ColorDialog()
        Me.MyOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.PropTimer = New System.Windows.Forms.Timer(Me._components)
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me._components)
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Prop.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.ForeColor = System.Drawing.Color.Black
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(784, 584)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Prop)
        Me.Panel1.Controls.Add(Me.MenuStrip1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.ForeColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 584)
        Me.Panel1.TabIndex = 3
        '
        'Prop
        '
        Me.Prop.Controls.Add(Me.MainSettings)
        Me.Prop.Controls.Add(Me.Scaling)
        Me.Prop.Controls.Add(Me.Look)
        Me.Prop.Controls.Add(Me.Led)
        Me.Prop.Controls.Add(Me.Pot)
        Me.Prop.Controls.Add(Me.Command)
        Me.Prop.Controls.Add(Me.Gauge)
        Me.Prop.Controls.Add(Me.CustomSliderSettings)
        Me.Prop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Prop.ForeColor = System.Drawing.Color.Black
        Me.Prop.Location = New System.Drawing.Point(0, 0)
        Me.Prop.Name = "Prop"
        Me.Prop.SelectedIndex = 0
        Me.Prop.Size = New System.Drawing.Size(784, 560)
        Me.Prop.TabIndex = 2
        '
        'MainSettings
        '
        Me.MainSettings.ForeColor = System.Drawing.Color.Black
        Me.MainSettings.Location = New System.Drawing.Point(4, 22)
        Me.MainSettings.Name = "MainSettings"
        Me.MainSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.MainSettings.Size = New System.Drawing.Size(776, 534)
        Me.MainSettings.TabIndex = 0
        Me.MainSettings.Text = "Main Settings"
        Me.MainSettings.UseVisualStyleBackColor = True
        '
        'Scaling
        '
        Me.Scaling.ForeColor = System.Drawing.Color.Black
        Me.Scaling.Location = New System.Drawing.Point(4, 22)
        Me.Scaling.Name = "Scaling"
        Me.Scaling.Padding = New System.Windows.Forms.Padding(3)
        Me.Scaling.Size = New System.Drawing.Size(616, 534)
        Me.Scaling.TabIndex = 1
        Me.Scaling.Text = "Scaling"
        Me.Scaling.UseVisualStyleBackColor = True
        '
        'Look
        '
        Me.Look.ForeColor = System.Drawing.Color.Black
        Me.Look.Location = New System.Drawing.Point(4, 22)
        Me.Look.Name = "Look"
        Me.Look.Padding = New System.Windows.Forms.Padding(3)
        Me.Look.Size = New System.Drawing.Size(616, 534)
        Me.Look.TabIndex = 2
        Me.Look.Text = "look"
        Me.Look.UseVisualStyleBackColor = True
        '
        'Led
        '
        Me.Led.ForeColor = System.Drawing.Color.Black
        Me.Led.Location = New System.Drawing.Point(4, 22)
        Me.Led.Name = "Led"
        Me.Led.Padding = New System.Windows.Forms.Padding(3)
        Me.Led.Size = New System.Drawing.Size(616, 534)
        Me.Led.TabIndex = 3
        Me.Led.Text = "Led"
        Me.Led.UseVisualStyleBackColor = True
        '
        'Pot
        '
        Me.Pot.ForeColor = System.Drawing.Color.Black
        Me.Pot.Location = New System.Drawing.Point(4, 22)
        Me.Pot.Name = "Pot"
        Me.Pot.Padding = New System.Windows.Forms.Padding(3)
        Me.Pot.Size = New System.Drawing.Size(616, 534)
        Me.Pot.TabIndex = 4
        Me.Pot.Text = "Pot"
        Me.Pot.UseVisualStyleBackColor = True
        '
        'Command
        '
        Me.Command.ForeColor = System.Drawing.Color.Black
        Me.Command.Location = New System.Drawing.Point(4, 22)
        Me.Command.Name = "Command"
        Me.Command.Padding = New System.Windows.Forms.Padding(3)
        Me.Command.Size = New System.Drawing.Size(616, 534)
        Me.Command.TabIndex = 5
        Me.Command.Text = "Command"
        Me.Command.UseVisualStyleBackColor = True
        '
        'Gauge
        '
        Me.Gauge.ForeColor = System.Drawing.Color.Black
        Me.Gauge.Location = New System.Drawing.Point(4, 22)
        Me.Gauge.Name = "Gauge"
        Me.Gauge.Padding = New System.Windows.Forms.Padding(3)
        Me.Gauge.Size = New System.Drawing.Size(616, 534)
        Me.Gauge.TabIndex = 6
        Me.Gauge.Text = "Gauge"
        Me.Gauge.UseVisualStyleBackColor = True
        '
        'CustomSliderSettings
        '
        Me.CustomSliderSettings.Location = New System.Drawing.Point(4, 22)
        Me.CustomSliderSettings.Name = "CustomSliderSettings"
        Me.CustomSliderSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.CustomSliderSettings.Size = New System.Drawing.Size(616, 534)
        Me.CustomSliderSettings.TabIndex = 7
        Me.CustomSliderSettings.Text = "CustomSliderSettings"
        Me.CustomSliderSettings.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.apply_command, Me.exit_Command})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 560)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'apply_command
        '
        Me.apply_command.Name = "apply_command"
        Me.apply_command.Size = New System.Drawing.Size(32, 20)
        Me.apply_command.Text = "ok"
        '
        'exit_Command
        '
        Me.exit_Command.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.exit_Command.Name = "exit_Command"
        Me.exit_Command.Size = New System.Drawing.Size(53, 20)
        Me.exit_Command.Text = "cancel"
        '
        'MyOpenFileDialog
        '
        Me.MyOpenFileDialog.FileName = " "
        '
        'PropTimer
        '
        Me.PropTimer.Enabled = True
        Me.PropTimer.Interval = 500
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Metro
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer)))
        '
        'frmProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(784, 584)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(510, 550)
        Me.Name = "frmProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "P"
        Me.TopMost = True
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Prop.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Prop As System.Windows.Forms.TabControl
    Friend WithEvents MainSettings As TabPage
    Friend WithEvents Scaling As TabPage
    Friend WithEvents Look As TabPage
    Friend WithEvents Led As TabPage
    Friend WithEvents Pot As TabPage
    Friend WithEvents MyFontDialog As FontDialog
    Friend WithEvents MyColorDialog As ColorDialog
    Friend WithEvents MyOpenFileDialog As OpenFileDialog
    Friend WithEvents PropTimer As System.Windows.Forms.Timer
    Friend WithEvents Command As TabPage
    Friend WithEvents Gauge As TabPage
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents apply_command As ToolStripMenuItem
    Friend WithEvents exit_Command As ToolStripMenuItem
    Friend WithEvents StyleManager1 As DevComponents.DotNetBar.StyleManager
    Friend WithEvents CustomSliderSettings As TabPage

    Private Sub OnApplyCommandClick(sender As Object, e As EventArgs) Handles apply_command.Click
        Apply_gen(True)
    End Sub

End Class
End Namespace
