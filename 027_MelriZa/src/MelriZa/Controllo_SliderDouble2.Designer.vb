Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Controllo_SliderDouble2
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim FrameColor1 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim FrameColor2 As DevComponents.Instrumentation.GradientFillColor = New DevComponents.Instrumentation.GradientFillColor()
        Dim GaugeLinearScale2 As DevComponents.Instrumentation.GaugeLinearScale = New DevComponents.Instrumentation.GaugeLinearScale()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Controllo_SliderDouble2))
        Dim GaugeNeedlePointer1 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugeNeedlePointer2 As DevComponents.Instrumentation.GaugePointer = New DevComponents.Instrumentation.GaugePointer()
        Dim GaugeSection2 As DevComponents.Instrumentation.GaugeSection = New DevComponents.Instrumentation.GaugeSection()
        Me.MySlider = New DevComponents.Instrumentation.GaugeControl()
        Me.ButtonMinus = New DevComponents.DotNetBar.ButtonX()
        Me.ButtonPlus = New DevComponents.DotNetBar.ButtonX()
        CType(Me.MySlider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MySlider
        '
        Me.MySlider.BackColor = System.Drawing.Color.Transparent
        Me.MySlider.Dock = System.Windows.Forms.DockStyle.Fill
        FrameColor1.Color1 = System.Drawing.Color.Blue
        FrameColor1.Color2 = System.Drawing.Color.Blue
        Me.MySlider.Frame.BackColor = FrameColor1
        FrameColor2.BorderColor = System.Drawing.Color.Gainsboro
        FrameColor2.BorderWidth = 1
        FrameColor2.Color1 = System.Drawing.Color.White
        FrameColor2.Color2 = System.Drawing.Color.DimGray
        Me.MySlider.Frame.FrameColor = FrameColor2
        Me.MySlider.Frame.InnerBevel = 0!
        Me.MySlider.Frame.OuterBevel = 0!
        Me.MySlider.Frame.RoundRectangleArc = 0!
        Me.MySlider.Frame.Style = DevComponents.Instrumentation.GaugeFrameStyle.Rectangular
        Me.MySlider.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        GaugeLinearScale2.Labels.Visible = False
        GaugeLinearScale2.Location = CType(resources.GetObject("GaugeLinearScale2.Location"), System.Drawing.PointF)
        GaugeLinearScale2.MajorTickMarks.Layout.Length = 0.1!
        GaugeLinearScale2.MajorTickMarks.Layout.Width = 0.074!
        GaugeLinearScale2.MaxPin.Name = "MaxPin"
        GaugeLinearScale2.MaxPin.Visible = False
        GaugeLinearScale2.MaxValue = 50R
        GaugeLinearScale2.MinorTickMarks.Visible = False
        GaugeLinearScale2.MinPin.Name = "MinPin"
        GaugeLinearScale2.MinPin.Visible = False
        GaugeLinearScale2.Name = ";yScale"
        GaugeNeedlePointer1.AllowUserChange = True
        GaugeNeedlePointer1.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugeNeedlePointer1.CapFillColor.BorderWidth = 1
        GaugeNeedlePointer1.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugeNeedlePointer1.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugeNeedlePointer1.CapStyle = DevComponents.Instrumentation.NeedlePointerCapStyle.None
        GaugeNeedlePointer1.ChangeCursor = System.Windows.Forms.Cursors.NoMoveHoriz
        GaugeNeedlePointer1.DampeningSweepTime = 0R
        GaugeNeedlePointer1.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugeNeedlePointer1.FillColor.BorderWidth = 1
        GaugeNeedlePointer1.FillColor.Color1 = System.Drawing.Color.Orange
        GaugeNeedlePointer1.FillColor.Color2 = System.Drawing.Color.Orange
        GaugeNeedlePointer1.Length = 0.29!
        GaugeNeedlePointer1.Name = "MyPointer"
        GaugeNeedlePointer1.Placement = DevComponents.Instrumentation.DisplayPlacement.Near
        GaugeNeedlePointer1.ScaleOffset = 0.05!
        GaugeNeedlePointer1.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugeNeedlePointer1.ThermoBackColor.BorderWidth = 1
        GaugeNeedlePointer1.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugeNeedlePointer1.Width = 0.4!
        GaugeNeedlePointer2.CapFillColor.BorderColor = System.Drawing.Color.DimGray
        GaugeNeedlePointer2.CapFillColor.BorderWidth = 1
        GaugeNeedlePointer2.CapFillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugeNeedlePointer2.CapFillColor.Color2 = System.Drawing.Color.DimGray
        GaugeNeedlePointer2.DampeningSweepTime = 0R
        GaugeNeedlePointer2.FillColor.BorderColor = System.Drawing.Color.DimGray
        GaugeNeedlePointer2.FillColor.BorderWidth = 1
        GaugeNeedlePointer2.FillColor.Color1 = System.Drawing.Color.WhiteSmoke
        GaugeNeedlePointer2.FillColor.Color2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        GaugeNeedlePointer2.FillColor.GradientFillType = DevComponents.Instrumentation.GradientFillType.Vertical
        GaugeNeedlePointer2.Name = "MyBar"
        GaugeNeedlePointer2.Style = DevComponents.Instrumentation.PointerStyle.Bar
        GaugeNeedlePointer2.ThermoBackColor.BorderColor = System.Drawing.Color.Black
        GaugeNeedlePointer2.ThermoBackColor.BorderWidth = 1
        GaugeNeedlePointer2.ThermoBackColor.Color1 = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer))
        GaugeNeedlePointer2.Value = 0R
        GaugeNeedlePointer2.Width = 0.12!
        GaugeLinearScale2.Pointers.AddRange(New DevComponents.Instrumentation.GaugePointer() {GaugeNeedlePointer1, GaugeNeedlePointer2})
        GaugeSection2.FillColor.Color1 = System.Drawing.Color.White
        GaugeSection2.FillColor.Color2 = System.Drawing.Color.White
        GaugeSection2.Name = "MySection"
        GaugeLinearScale2.Sections.AddRange(New DevComponents.Instrumentation.GaugeSection() {GaugeSection2})
        GaugeLinearScale2.Size = New System.Drawing.SizeF(0.7!, 1.8!)
        GaugeLinearScale2.Width = 0.1!
        Me.MySlider.LinearScales.AddRange(New DevComponents.Instrumentation.GaugeLinearScale() {GaugeLinearScale2})
        Me.MySlider.Location = New System.Drawing.Point(0, 0)
        Me.MySlider.Name = "MySlider"
        Me.MySlider.Size = New System.Drawing.Size(150, 35)
        Me.MySlider.TabIndex = 0
        '
        'ButtonMinus
        '
        Me.ButtonMinus.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonMinus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonMinus.BackColor = System.Drawing.Color.Blue
        Me.ButtonMinus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ButtonMinus.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonMinus.Image = Global.My.Resources.Resources.minus1
        Me.ButtonMinus.Location = New System.Drawing.Point(3, 14)
        Me.ButtonMinus.Name = "ButtonMinus"
        Me.ButtonMinus.Shape = New DevComponents.DotNetBar.EllipticalShapeDescriptor()
        Me.ButtonMinus.Size = New System.Drawing.Size(18, 18)
        Me.ButtonMinus.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ButtonMinus.TabIndex = 2
        '
        'ButtonPlus
        '
        Me.ButtonPlus.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonPlus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPlus.BackColor = System.Drawing.Color.Blue
        Me.ButtonPlus.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonPlus.Image = Global.My.Resources.Resources.plus1
        Me.ButtonPlus.Location = New System.Drawing.Point(129, 14)
        Me.ButtonPlus.Name = "ButtonPlus"
        Me.ButtonPlus.Shape = New DevComponents.DotNetBar.EllipticalShapeDescriptor()
        Me.ButtonPlus.Size = New System.Drawing.Size(18, 18)
        Me.ButtonPlus.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ButtonPlus.TabIndex = 3
        '
        'Controllo_SliderDouble2
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.ButtonPlus)
        Me.Controls.Add(Me.ButtonMinus)
        Me.Controls.Add(Me.MySlider)
        Me.Name = "Controllo_SliderDouble2"
        Me.Size = New System.Drawing.Size(150, 35)
        CType(Me.MySlider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents MySlider As DevComponents.Instrumentation.GaugeControl
    Friend WithEvents ButtonMinus As DevComponents.DotNetBar.ButtonX
    Friend WithEvents ButtonPlus As DevComponents.DotNetBar.ButtonX

End Class
End Namespace
