Imports DevComponents
Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Controllo_tipo_CircularGauge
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
    'Non modificarla tramite l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GaugeCircularScale1 As DevComponents.Instrumentation.GaugeCircularScale = New DevComponents.Instrumentation.GaugeCircularScale
        Dim GradientFillColor1 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor
        Dim GradientFillColor2 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor
        Dim GaugePointer1 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer
        Dim GaugePointer2 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer
        Dim GaugeSection1 As DevComponents.Instrumentation.GaugeSection = New DevComponents.Instrumentation.GaugeSection
        Dim GradientFillColor3 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor
        Dim GradientFillColor4 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor
        Dim GaugeText1 As DevComponents.Instrumentation.GaugeText = New DevComponents.Instrumentation.GaugeText
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Controllo_tipo_CircularGauge))
        Dim GaugeText2 As DevComponents.Instrumentation.GaugeText = New DevComponents.Instrumentation.GaugeText
        Dim GaugeText3 As DevComponents.Instrumentation.GaugeText = New DevComponents.Instrumentation.GaugeText
        Dim StateIndicator1 As DevComponents.Instrumentation.StateIndicator = New DevComponents.Instrumentation.StateIndicator
        Dim GaugeText4 As DevComponents.Instrumentation.GaugeText = New DevComponents.Instrumentation.GaugeText
        Me.MyCircularGauge = New DevComponents.Instrumentation.GaugeControl
        CType(Me.MyCircularGauge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyCircularGauge
        '
        Me.MyCircularGauge.BackColor = System.Drawing.Color.White
        GaugeCircularScale1.BorderColor = System.Drawing.Color.Yellow
        GaugeCircularScale1.BorderWidth = 3
        GaugeCircularScale1.Labels.FormatString = "#0"
        GaugeCircularScale1.Labels.Layout.RotateLabel = False
        GaugeCircularScale1.MajorTickMarks.Interval = 100.0R
        GradientFillColor1.BorderColor = System.Drawing.Color.DimGray
        GradientFillColor1.BorderWidth = 1
        GradientFillColor1.Color1 = System.Drawing.Color.Black
        GradientFillColor1.Color2 = System.Drawing.Color.Black
        GaugeCircularScale1.MajorTickMarks.Layout.FillColor = GradientFillColor1
        GaugeCircularScale1.MajorTickMarks.Layout.ScaleOffset = -0.05!
        GaugeCircularScale1.MajorTickMarks.Layout.Style = CType(4, DevComponents.Instrumentation.GaugeMarkerStyle)
        GaugeCircularScale1.MajorTickMarks.Layout.Width = 0.04!
        GaugeCircularScale1.MaxPin.Name = "MaxPin"
        GaugeCircularScale1.MaxValue = 1000.0R
        GaugeCircularScale1.MinorTickMarks.Interval = 20.0R
        GradientFillColor2.BorderColor = System.Drawing.Color.DimGray
        GradientFillColor2.BorderWidth = 1
        GradientFillColor2.Color1 = System.Drawing.Color.Black
        GradientFillColor2.Color2 = System.Drawing.Color.Black
        GaugeCircularScale1.MinorTickMarks.Layout.FillColor = GradientFillColor2
        GaugeCircularScale1.MinorTickMarks.Layout.ScaleOffset = -0.03!
        GaugeCircularScale1.MinorTickMarks.Layout.Width = 0.02!
        GaugeCircularScale1.MinPin.Name = "MinPin"
        GaugeCircularScale1.Name = "MyScale"
        GaugePointer1.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer1.CapFillColor.BorderWidth = 1
        GaugePointer1.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer1.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer1.DampeningSweepTime = 0.0R
        GaugePointer1.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer1.FillColor.BorderWidth = 1
        GaugePointer1.FillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer1.FillColor.Color2 = System.Drawing.Color.Red
        GaugePointer1.Length = 0.25!
        GaugePointer1.Name = "MyValuePointer"
        GaugePointer1.Style = CType(2, DevComponents.Instrumentation.PointerStyle)
        GaugePointer2.AllowUserChange = True
        GaugePointer2.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer2.CapFillColor.BorderWidth = 1
        GaugePointer2.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer2.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugePointer2.DampeningSweepTime = 0.0R
        GaugePointer2.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugePointer2.FillColor.BorderWidth = 1
        GaugePointer2.FillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugePointer2.FillColor.Color2 = System.Drawing.Color.Blue
        GaugePointer2.Length = 0.463!
        GaugePointer2.MarkerStyle = CType(1, DevComponents.Instrumentation.GaugeMarkerStyle)
        GaugePointer2.Name = "MyChangePointer"
        GaugePointer2.ScaleOffset = 0.088!
        GaugePointer2.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugePointer2.ThermoBackColor.BorderWidth = 1
        GaugePointer2.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugePointer2.Width = 0.3!
        GaugeCircularScale1.Pointers.AddRange(New DevComponents.Instrumentation.GaugePointer() {GaugePointer1, GaugePointer2})
        GaugeCircularScale1.Radius = 0.44!
        GaugeSection1.CapFillColor.BorderColor = System.Drawing.Color.White
        GaugeSection1.FillColor.BorderWidth = 1
        GaugeSection1.FillColor.Color1 = System.Drawing.Color.Navy
        GaugeSection1.FillColor.Color2 = System.Drawing.Color.Navy
        GaugeSection1.Name = "MySection"
        GaugeSection1.ScaleOffset = 0.06!
        GaugeSection1.Width = 0.02!
        GaugeCircularScale1.Sections.AddRange(New DevComponents.Instrumentation.GaugeSection() {GaugeSection1})
        GaugeCircularScale1.StartAngle = 145.0!
        GaugeCircularScale1.SweepAngle = 250.0!
        GaugeCircularScale1.Width = 0.0!
        Me.MyCircularGauge.CircularScales.AddRange(New DevComponents.Instrumentation.GaugeCircularScale() {GaugeCircularScale1})
        Me.MyCircularGauge.Dock = System.Windows.Forms.DockStyle.Fill
        GradientFillColor3.Color1 = System.Drawing.Color.White
        GradientFillColor3.Color2 = System.Drawing.Color.White
        Me.MyCircularGauge.Frame.BackColor = GradientFillColor3
        Me.MyCircularGauge.Frame.ClipOuterFrame = True
        GradientFillColor4.BorderColor = System.Drawing.Color.Gainsboro
        GradientFillColor4.BorderWidth = 1
        GradientFillColor4.Color1 = System.Drawing.Color.White
        GradientFillColor4.Color2 = System.Drawing.Color.Silver
        GradientFillColor4.GradientFillType = CType(4, DevComponents.Instrumentation.GradientFillType)
        Me.MyCircularGauge.Frame.FrameColor = GradientFillColor4
        Me.MyCircularGauge.Frame.InnerBevel = 0.01!
        Me.MyCircularGauge.Frame.OuterBevel = 0.01!
        Me.MyCircularGauge.Frame.Style = DevComponents.Instrumentation.GaugeFrameStyle.Circular
        GaugeText1.BackColor.BorderColor = System.Drawing.Color.Black
        GaugeText1.BackColor.BorderWidth = 1
        GaugeText1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeText1.Location = CType(resources.GetObject("GaugeText1.Location"), System.Drawing.PointF)
        GaugeText1.Name = "MyValue"
        GaugeText1.Size = New System.Drawing.SizeF(0.53!, 0.1!)
        GaugeText1.Text = ""
        GaugeText2.BackColor.BorderColor = System.Drawing.Color.Transparent
        GaugeText2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeText2.Location = CType(resources.GetObject("GaugeText2.Location"), System.Drawing.PointF)
        GaugeText2.Name = "MyUnit"
        GaugeText2.Size = New System.Drawing.SizeF(0.44!, 0.08!)
        GaugeText2.Text = "UUUUUUUUU"
        GaugeText3.BackColor.BorderColor = System.Drawing.Color.Black
        GaugeText3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeText3.Location = CType(resources.GetObject("GaugeText3.Location"), System.Drawing.PointF)
        GaugeText3.Name = "MyDivider"
        GaugeText3.Size = New System.Drawing.SizeF(0.35!, 0.1!)
        GaugeText3.Text = "*1000"
        StateIndicator1.BackColor.BorderColor = System.Drawing.Color.DimGray
        StateIndicator1.BackColor.BorderWidth = 2
        StateIndicator1.BackColor.Color1 = System.Drawing.Color.Green
        StateIndicator1.BackColor.Color2 = System.Drawing.Color.Green
        StateIndicator1.EmptyString = ""
        StateIndicator1.Location = CType(resources.GetObject("StateIndicator1.Location"), System.Drawing.PointF)
        StateIndicator1.MaxValue = 80.0R
        StateIndicator1.MinValue = 20.0R
        StateIndicator1.Name = "MyStateIndicator"
        StateIndicator1.Size = New System.Drawing.SizeF(0.06!, 0.06!)
        GaugeText4.BackColor.BorderColor = System.Drawing.Color.Black
        GaugeText4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        GaugeText4.Location = CType(resources.GetObject("GaugeText4.Location"), System.Drawing.PointF)
        GaugeText4.Name = "MyName"
        GaugeText4.Size = New System.Drawing.SizeF(0.4!, 0.08!)
        GaugeText4.Text = "NNNNNNNNN"
        Me.MyCircularGauge.GaugeItems.AddRange(New DevComponents.Instrumentation.GaugeItem() {GaugeText1, GaugeText2, GaugeText3, StateIndicator1, GaugeText4})
        Me.MyCircularGauge.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.MyCircularGauge.Location = New System.Drawing.Point(0, 0)
        Me.MyCircularGauge.Name = "MyCircularGauge"
        Me.MyCircularGauge.Size = New System.Drawing.Size(364, 297)
        Me.MyCircularGauge.TabIndex = 1
        '
        'Controllo_tipo_CircularGauge
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.MyCircularGauge)
        Me.Name = "Controllo_tipo_CircularGauge"
        Me.Size = New System.Drawing.Size(364, 297)
        CType(Me.MyCircularGauge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents MyCircularGauge As Global.DevComponents.Instrumentation.GaugeControl
End Class
End Namespace
