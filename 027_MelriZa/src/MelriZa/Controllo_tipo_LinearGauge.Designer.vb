Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_LinearGauge
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GradientFillColor3 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GradientFillColor2 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GaugeText2 As DevComponents.Instrumentation.GaugeText = New DevComponents.Instrumentation.GaugeText()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Controllo_tipo_LinearGauge))
        Dim GaugeLinearScale2 As DevComponents.Instrumentation.GaugeLinearScale = New DevComponents.Instrumentation.GaugeLinearScale()
        Dim GradientFillColor1 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GaugePointer3 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugePointer7 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugeStrip2 As DevComponents.Instrumentation.GaugeSection = New DevComponents.Instrumentation.GaugeSection()
        Me.MyLinearGauge = New DevComponents.Instrumentation.GaugeControl()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.DataLabel = New DevComponents.DotNetBar.LabelX()
        CType(Me.MyLinearGauge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyLinearGauge
        '
        Me.MyLinearGauge.BackColor = System.Drawing.Color.LightSteelBlue
        Me.MyLinearGauge.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MyLinearGauge.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyLinearGauge.ForeColor = System.Drawing.SystemColors.ControlText
        GradientFillColor3.BorderColor = System.Drawing.Color.Transparent
        GradientFillColor3.Color1 = System.Drawing.Color.Transparent
        GradientFillColor3.Color2 = System.Drawing.Color.Transparent
        Me.MyLinearGauge.Frame.BackColor = GradientFillColor3
        GradientFillColor2.BorderColor = System.Drawing.Color.DimGray
        GradientFillColor2.BorderWidth = 2
        GradientFillColor2.Color1 = System.Drawing.Color.Transparent
        GradientFillColor2.Color2 = System.Drawing.Color.Transparent
        Me.MyLinearGauge.Frame.FrameColor = GradientFillColor2
        Me.MyLinearGauge.Frame.InnerBevel = 0!
        Me.MyLinearGauge.Frame.OuterBevel = 0!
        Me.MyLinearGauge.Frame.Style = DevComponents.Instrumentation.GaugeFrameStyle.Rectangular
        GaugeText2.AutoSize = False
        GaugeText2.BackColor.BorderColor = System.Drawing.Color.Black
        GaugeText2.BackColor.Color1 = System.Drawing.Color.White
        GaugeText2.BackColor.Color2 = System.Drawing.Color.White
        GaugeText2.BackColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.HorizontalCenter
        GaugeText2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!)
        GaugeText2.Location = CType(resources.GetObject("GaugeText4.Location"), System.Drawing.PointF)
        GaugeText2.Name = "MyValue"
        GaugeText2.Size = New System.Drawing.SizeF(0.99!, 0.5!)
        GaugeText2.Text = "Sample text 1234"
        GaugeText2.Tooltip = ""
        GaugeText2.UnderScale = False
        Me.MyLinearGauge.GaugeItems.AddRange(New DevComponents.Instrumentation.GaugeItem() {GaugeText2})
        Me.MyLinearGauge.LicenseKey = "YOUR-LICENSE-KEY"
        GaugeLinearScale2.BorderColor = System.Drawing.Color.DimGray
        GaugeLinearScale2.Labels.FormatString = "#0"
        GaugeLinearScale2.Labels.Layout.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeLinearScale2.Labels.Layout.Placement = DevComponents.Instrumentation.DisplayPlacement.Center
        GaugeLinearScale2.Labels.Layout.ScaleOffset = 0.3!
        GaugeLinearScale2.Labels.Visible = False
        GaugeLinearScale2.Location = CType(resources.GetObject("GaugeLinearScale4.Location"), System.Drawing.PointF)
        GaugeLinearScale2.MajorTickMarks.Interval = 1000.0R
        GradientFillColor1.BorderColor = System.Drawing.Color.DimGray
        GradientFillColor1.BorderWidth = 1
        GradientFillColor1.Color1 = System.Drawing.Color.Black
        GradientFillColor1.Color2 = System.Drawing.Color.Black
        GaugeLinearScale2.MajorTickMarks.Layout.FillColor = GradientFillColor1
        GaugeLinearScale2.MajorTickMarks.Layout.Length = 0.1!
        GaugeLinearScale2.MajorTickMarks.Layout.ScaleOffset = 0.06!
        GaugeLinearScale2.MajorTickMarks.Layout.Style = DevComponents.Instrumentation.GaugeMarkerStyle.Star7
        GaugeLinearScale2.MajorTickMarks.Layout.Width = 0.01!
        GaugeLinearScale2.MajorTickMarks.Visible = False
        GaugeLinearScale2.MaxPin.Name = "MaxPin"
        GaugeLinearScale2.MaxPin.Visible = False
        GaugeLinearScale2.MaxValue = 13000.0R
        GaugeLinearScale2.MinorTickMarks.Interval = 200.0R
        GaugeLinearScale2.MinorTickMarks.Layout.Length = 0.05!
        GaugeLinearScale2.MinorTickMarks.Layout.ScaleOffset = 0.06!
        GaugeLinearScale2.MinorTickMarks.Layout.Width = 0.01!
        GaugeLinearScale2.MinorTickMarks.Visible = False
        GaugeLinearScale2.MinPin.Name = "MinPin"
        GaugeLinearScale2.MinPin.Visible = False
        GaugeLinearScale2.Name = "MainScale"
        GaugePointer3.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer3.CapFillColor.BorderWidth = 1
        GaugePointer3.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer3.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer3.DampeningSweepTime = 0.0R
        GaugePointer3.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer3.FillColor.BorderWidth = 1
        GaugePointer3.FillColor.Color1 = System.Drawing.Color.DodgerBlue
        GaugePointer3.FillColor.Color2 = System.Drawing.Color.AliceBlue
        GaugePointer3.FillColor.GradientAngle = 50
        GaugePointer3.FillColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.Angle
        GaugePointer3.Name = "MyValuePointer"
        GaugePointer3.Style = DevComponents.Instrumentation.PointerStyle.Bar
        GaugePointer3.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugePointer3.ThermoBackColor.BorderWidth = 1
        GaugePointer3.ThermoBackColor.Color1 = System.Drawing.SystemColors.Control
        GaugePointer3.Value = 3000.0R
        GaugePointer3.Width = 0.8!
        GaugePointer7.AllowUserChange = True
        GaugePointer7.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer7.CapFillColor.BorderWidth = 1
        GaugePointer7.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer7.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer7.DampeningSweepTime = 0.0R
        GaugePointer7.FillColor.BorderColor = System.Drawing.Color.Black
        GaugePointer7.FillColor.BorderWidth = 1
        GaugePointer7.FillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer7.FillColor.Color2 = System.Drawing.Color.Blue
        GaugePointer7.Length = 0.8!
        GaugePointer7.MarkerStyle = DevComponents.Instrumentation.GaugeMarkerStyle.Diamond
        GaugePointer7.Name = "MyChangePointer"
        GaugePointer7.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugePointer7.ThermoBackColor.BorderWidth = 1
        GaugePointer7.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugePointer7.Value = 3000.0R
        GaugePointer7.Width = 0.3!
        GaugeLinearScale2.Pointers.AddRange(New DevComponents.Instrumentation.GaugePointer() {GaugePointer3, GaugePointer7})
        GaugeStrip2.FillColor.Color1 = System.Drawing.SystemColors.Control
        GaugeStrip2.FillColor.Color2 = System.Drawing.SystemColors.Control
        GaugeStrip2.Name = "MainSection"
        GaugeLinearScale2.Sections.AddRange(New DevComponents.Instrumentation.GaugeSection() {GaugeStrip2})
        GaugeLinearScale2.Size = New System.Drawing.SizeF(0.99!, 0.5!)
        GaugeLinearScale2.Width = 1.0!
        Me.MyLinearGauge.LinearScales.AddRange(New DevComponents.Instrumentation.GaugeLinearScale() {GaugeLinearScale2})
        Me.MyLinearGauge.Location = New System.Drawing.Point(0, 0)
        Me.MyLinearGauge.Name = "MyLinearGauge"
        Me.MyLinearGauge.Size = New System.Drawing.Size(1264, 434)
        Me.MyLinearGauge.TabIndex = 9
        '
        'DataLabel
        '
        Me.DataLabel.BackColor = System.Drawing.Color.White
        Me.DataLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.DataLabel.Location = New System.Drawing.Point(196, 236)
        Me.DataLabel.Name = "DataLabel"
        Me.DataLabel.Size = New System.Drawing.Size(308, 164)
        Me.DataLabel.TabIndex = 10
        Me.DataLabel.Text = "LabelX1"
        Me.DataLabel.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'Controllo_tipo_LinearGauge
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.DataLabel)
        Me.Controls.Add(Me.MyLinearGauge)
        Me.Name = "Controllo_tipo_LinearGauge"
        Me.Size = New System.Drawing.Size(1264, 434)
        CType(Me.MyLinearGauge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents MyLinearGauge As DevComponents.Instrumentation.GaugeControl
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents DataLabel As DevComponents.DotNetBar.LabelX

End Class
End Namespace
