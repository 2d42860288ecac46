Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_potenziometro
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'overridedi Dispose per pulire l'elenco dei componenti.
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

    Friend WithEvents MyPotTitle As DevComponents.DotNetBar.LabelX
    Friend WithEvents MySideGrid As DBDataGridView
    Friend WithEvents MyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MyCursorLayout As System.Windows.Forms.TableLayoutPanel
    Friend _potValueBox As System.Windows.Forms.TextBox
    Friend WithEvents MyCursor As DevComponents.Instrumentation.GaugeControl

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim GradientFillColor5 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GradientFillColor6 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GaugeLinearScale1 As DevComponents.Instrumentation.GaugeLinearScale = New DevComponents.Instrumentation.GaugeLinearScale()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Controllo_tipo_potenziometro))
        Dim GradientFillColor7 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GaugePointer1 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugePointer2 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugeSection1 As DevComponents.Instrumentation.GaugeSection = New DevComponents.Instrumentation.GaugeSection()
        Me.MyPotTitle = New DevComponents.DotNetBar.LabelX()
        Me.MySideGrid = New MelriZa.DBDataGridView()
        Me.MyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.MyCursorLayout = New System.Windows.Forms.TableLayoutPanel()
        Me._potValueBox = New System.Windows.Forms.TextBox()
        Me.MyCursor = New DevComponents.Instrumentation.GaugeControl()
        CType(Me.MySideGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MyLayout.SuspendLayout()
        Me.MyCursorLayout.SuspendLayout()
        CType(Me.MyCursor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyPotTitle
        '
        Me.MyPotTitle.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.MyPotTitle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.MyPotTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyPotTitle.Location = New System.Drawing.Point(0, 0)
        Me.MyPotTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.MyPotTitle.Name = "MyPotTitle"
        Me.MyPotTitle.Size = New System.Drawing.Size(39, 20)
        Me.MyPotTitle.TabIndex = 0
        Me.MyPotTitle.Text = "Title"
        Me.MyPotTitle.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'MySideGrid
        '
        Me.MySideGrid.AllowUserToAddRows = False
        Me.MySideGrid.AllowUserToDeleteRows = False
        Me.MySideGrid.AllowUserToResizeColumns = False
        Me.MySideGrid.AllowUserToResizeRows = False
        Me.MySideGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.MySideGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MySideGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.MySideGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MySideGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.MySideGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MySideGrid.Location = New System.Drawing.Point(39, 0)
        Me.MySideGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.MySideGrid.Name = "MySideGrid"
        Me.MySideGrid.ReadOnly = True
        Me.MySideGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MySideGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.MySideGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.MySideGrid.Size = New System.Drawing.Size(145, 162)
        Me.MySideGrid.StandardTab = True
        Me.MySideGrid.TabIndex = 3
        Me.MySideGrid.TabStop = False
        Me.MySideGrid.Visible = False
        '
        'MyLayout
        '
        Me.MyLayout.ColumnCount = 2
        Me.MyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.MyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyLayout.Controls.Add(Me.MySideGrid, 1, 0)
        Me.MyLayout.Controls.Add(Me.MyCursorLayout, 0, 0)
        Me.MyLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyLayout.Location = New System.Drawing.Point(0, 0)
        Me.MyLayout.Name = "MyLayout"
        Me.MyLayout.RowCount = 1
        Me.MyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyLayout.Size = New System.Drawing.Size(184, 162)
        Me.MyLayout.TabIndex = 5
        '
        'MyCursorLayout
        '
        Me.MyCursorLayout.ColumnCount = 1
        Me.MyCursorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyCursorLayout.Controls.Add(Me.MyPotTitle, 0, 0)
        Me.MyCursorLayout.Controls.Add(Me._potValueBox, 0, 2)
        Me.MyCursorLayout.Controls.Add(Me.MyCursor, 0, 1)
        Me.MyCursorLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyCursorLayout.Location = New System.Drawing.Point(0, 0)
        Me.MyCursorLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.MyCursorLayout.Name = "MyCursorLayout"
        Me.MyCursorLayout.RowCount = 3
        Me.MyCursorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MyCursorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MyCursorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MyCursorLayout.Size = New System.Drawing.Size(39, 162)
        Me.MyCursorLayout.TabIndex = 0
        '
        'MyPotValue
        '
        Me._potValueBox.BackColor = System.Drawing.Color.White
        Me._potValueBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._potValueBox.Location = New System.Drawing.Point(0, 142)
        Me._potValueBox.Margin = New System.Windows.Forms.Padding(0)
        Me._potValueBox.Name = "MyPotValue"
        Me._potValueBox.ReadOnly = True
        Me._potValueBox.Size = New System.Drawing.Size(39, 26)
        Me._potValueBox.TabIndex = 3
        Me._potValueBox.Text = "0"
        Me._potValueBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'MyCursor
        '
        Me.MyCursor.BackColor = System.Drawing.SystemColors.Control
        Me.MyCursor.Dock = System.Windows.Forms.DockStyle.Fill
        GradientFillColor5.Color1 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        GradientFillColor5.Color2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MyCursor.Frame.BackColor = GradientFillColor5
        GradientFillColor6.BorderColor = System.Drawing.Color.Gainsboro
        GradientFillColor6.BorderWidth = 1
        GradientFillColor6.Color1 = System.Drawing.Color.White
        GradientFillColor6.Color2 = System.Drawing.Color.DimGray
        Me.MyCursor.Frame.FrameColor = GradientFillColor6
        Me.MyCursor.Frame.Style = DevComponents.Instrumentation.GaugeFrameStyle.Rectangular
        Me.MyCursor.LicenseKey = "YOUR-LICENSE-KEY"
        GaugeLinearScale1.Labels.Layout.AutoSize = False
        GaugeLinearScale1.Labels.Layout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeLinearScale1.Labels.Layout.ScaleOffset = -0.3!
        GaugeLinearScale1.Labels.Visible = False
        GaugeLinearScale1.Location = CType(resources.GetObject("GaugeLinearScale1.Location"), System.Drawing.PointF)
        GaugeLinearScale1.MajorTickMarks.Interval = 50.0R
        GradientFillColor7.BorderColor = System.Drawing.Color.DimGray
        GradientFillColor7.BorderWidth = 1
        GradientFillColor7.Color1 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        GradientFillColor7.Color2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        GaugeLinearScale1.MajorTickMarks.Layout.FillColor = GradientFillColor7
        GaugeLinearScale1.MajorTickMarks.Layout.Length = 0.463!
        GaugeLinearScale1.MajorTickMarks.Layout.ScaleOffset = 0.294!
        GaugeLinearScale1.MajorTickMarks.Layout.Style = DevComponents.Instrumentation.GaugeMarkerStyle.Trapezoid
        GaugeLinearScale1.MajorTickMarks.Layout.Width = 0.27!
        GaugeLinearScale1.MajorTickMarks.Visible = False
        GaugeLinearScale1.MaxPin.Name = "MaxPin"
        GaugeLinearScale1.MaxPin.Visible = False
        GaugeLinearScale1.MinorTickMarks.Interval = 10.0R
        GaugeLinearScale1.MinorTickMarks.Layout.Length = 1.0!
        GaugeLinearScale1.MinPin.Name = "MinPin"
        GaugeLinearScale1.MinPin.Visible = False
        GaugeLinearScale1.Name = "Scale1"
        GaugeLinearScale1.Orientation = System.Windows.Forms.Orientation.Vertical
        GaugePointer1.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer1.CapFillColor.BorderWidth = 1
        GaugePointer1.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer1.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer1.DampeningSweepTime = 0.0R
        GaugePointer1.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer1.FillColor.BorderWidth = 1
        GaugePointer1.FillColor.Color1 = System.Drawing.Color.Lime
        GaugePointer1.FillColor.Color2 = System.Drawing.Color.DarkOliveGreen
        GaugePointer1.FillColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.Angle
        GaugePointer1.Name = "Barone"
        GaugePointer1.Style = DevComponents.Instrumentation.PointerStyle.Bar
        GaugePointer1.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugePointer1.ThermoBackColor.BorderWidth = 1
        GaugePointer1.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugePointer1.Value = 50.0R
        GaugePointer1.Width = 0.5!
        GaugePointer2.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer2.CapFillColor.BorderWidth = 1
        GaugePointer2.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer2.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer2.DampeningSweepTime = 0.0R
        GaugePointer2.FillColor.BorderColor = System.Drawing.Color.MidnightBlue
        GaugePointer2.FillColor.BorderWidth = 1
        GaugePointer2.FillColor.Color1 = System.Drawing.Color.White
        GaugePointer2.FillColor.Color2 = System.Drawing.Color.White
        GaugePointer2.FillColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.HorizontalCenter
        GaugePointer2.Length = 0.653!
        GaugePointer2.Name = "PuntatoreATriangolo"
        GaugePointer2.Placement = DevComponents.Instrumentation.DisplayPlacement.Far
        GaugePointer2.ScaleOffset = -0.272!
        GaugePointer2.SnapInterval = 1.0R
        GaugePointer2.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugePointer2.ThermoBackColor.BorderWidth = 1
        GaugePointer2.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugePointer2.Value = 50.0R
        GaugePointer2.Width = 0.5!
        GaugeLinearScale1.Pointers.AddRange(New DevComponents.Instrumentation.GaugePointer() {GaugePointer1, GaugePointer2})
        GaugeSection1.CapFillColor.BorderColor = System.Drawing.Color.White
        GaugeSection1.FillColor.BorderColor = System.Drawing.Color.Black
        GaugeSection1.FillColor.BorderWidth = 1
        GaugeSection1.FillColor.Color1 = System.Drawing.Color.White
        GaugeSection1.FillColor.Color2 = System.Drawing.Color.White
        GaugeSection1.FillColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.HorizontalCenter
        GaugeSection1.Name = "Section1"
        GaugeSection1.PointerFillColor.BorderColor = System.Drawing.Color.White
        GaugeSection1.Width = 1.0!
        GaugeLinearScale1.Sections.AddRange(New DevComponents.Instrumentation.GaugeSection() {GaugeSection1})
        GaugeLinearScale1.Size = New System.Drawing.SizeF(0.8!, 0.87!)
        GaugeLinearScale1.Width = 0.5!
        Me.MyCursor.LinearScales.AddRange(New DevComponents.Instrumentation.GaugeLinearScale() {GaugeLinearScale1})
        Me.MyCursor.Location = New System.Drawing.Point(0, 20)
        Me.MyCursor.Margin = New System.Windows.Forms.Padding(0)
        Me.MyCursor.Name = "MyCursor"
        Me.MyCursor.Size = New System.Drawing.Size(39, 122)
        Me.MyCursor.TabIndex = 4
        Me.MyCursor.Text = "MyCursor"
        '
        'Controllo_tipo_potenziometro
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.MyLayout)
        Me.DoubleBuffered = True
        Me.Name = "Controllo_tipo_potenziometro"
        Me.Size = New System.Drawing.Size(184, 162)
        CType(Me.MySideGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MyLayout.ResumeLayout(False)
        Me.MyCursorLayout.ResumeLayout(False)
        Me.MyCursorLayout.PerformLayout()
        CType(Me.MyCursor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
