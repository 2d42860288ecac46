' Dialog for editing one linear scaling (the G1, O1, G2, O2 values of
' DeviceCalibration.CalibrationImporter.CurrentMode.Row) with a live chart of engineering value
' against every raw code for a chosen byte width and signedness. Inizializza loads the row into
' the four double inputs and then sets Inizializzato, so the change handlers stay inert during
' setup. Each edit saves to the row, recalculates limits of calibration rows that use this
' scaling, then rebuilds the preview through RicalcolaPreviewScala and VisualizzaIngScala. Typing
' limits and pressing Enter runs the reverse path, deriving the constants from the limits.
' Inizializzato, FacendoAumenti and Me.Enabled together block re-entry while the code writes to
' its own controls.
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule
Imports DorroLio.ZenbeDor
Imports DorroLio.IxdeLioSharedFunctionsModule
Imports GallaNor.EvneZa
Imports LightningChartLib.WinForms.Charting
Imports LightningChartLib.WinForms.Charting.Axes
Imports LightningChartLib.WinForms.Charting.SeriesXY


Namespace IxdeLio
Partial Public Class FrmScalingEdit

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set in the constructor and cleared on the first visible show, so the saved position and size
    ''' are restored only once.
    ''' </summary>
    Dim DaCaricare As Boolean = False
    ''' <summary>
    ''' When False, no chart is created and VisualizzaIngScala draws nothing; the constructor sets
    ''' it to True.
    ''' </summary>
    Dim useLC As Boolean

    ''' <summary>
    ''' Chart control built in code rather than by the designer; it holds at most one point series,
    ''' the current preview.
    ''' </summary>
    Dim GraficoL As LightningChart

    ''' <summary>
    ''' False until Inizializza finishes; the ValueChanged and combo/checkbox handlers exit while it
    ''' is False. RicalcolaPreviewScala clears it for its own duration and restores it.
    ''' </summary>
    Dim Inizializzato As Boolean = False


    Public Sub New()
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The library's deployment key must be set before the first LightningChart instance is
        ' created below.
        Dim testLicense As String = "<LIGHTNINGCHART_DEPLOYMENT_KEY>"
        LightningChartLib.WinForms.Charting.LightningChart.SetDeploymentKey(testLicense)
        useLC = True


        ' The chart is configured by hand here because it is not part of the designer layout.
        If useLC Then
            GraficoL = New LightningChart
            GraficoL.Parent = Me
            GraficoL.Title.Visible = False

            GraficoL.ViewXY.LegendBoxes.Clear()

            GraficoL.BackColor = Color.White

            GraficoL.Background.Color = Color.White
            GraficoL.Background.GradientColor = Color.White
            ' No chart manager is attached, so this chart stands alone.
            GraficoL.ChartManager = Nothing

            ' With Dock Fill inside the table layout, the Location and Size below are overridden
            ' by the cell bounds.
            GraficoL.Dock = DockStyle.Fill
            GraficoL.Location = New System.Drawing.Point(3, 118)
            GraficoL.MinimumSize = New System.Drawing.Size(110, 90)
            GraficoL.Name = "GraficoL"
            GraficoL.Size = New System.Drawing.Size(686, 310)
            GraficoL.TabIndex = 7

            ' TableLayoutPanel.Controls.Add takes column then row, so the chart goes into column
            ' 0, row 1, moving it from the form to the layout panel.
            GeneralLayout.Controls.Add(GraficoL, 0, 1)
        End If

        ' Arms the one-time restore done in Form_VisibleChanged.
        DaCaricare = True


    End Sub

    ''' <summary>
    ''' Starts the close-request polling timer and subscribes to power events; FormClosed undoes
    ''' both.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True)> _
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshTimer.Enabled = True
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
    End Sub

    ''' <summary>
    ''' On resume from sleep or hibernation the timer is stopped and started again, so its interval
    ''' restarts from the moment of wake-up.
    ''' </summary>
    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            'It switch into hibernate or sleep wake up
            RefreshTimer.Stop()
            RefreshTimer.Start()
        End If
    End Sub

    <System.Reflection.Obfuscation(Exclude:=True)> _
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape cancels like the Cancel button: Confirmed is cleared before closing, so callers
        ' see the edit as not accepted.
        Dim KeyAscii As Integer = CInt(e.KeyCode)
        Dim Shift As Integer = CInt(e.KeyData) \ 65536

        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape

                DeviceCalibration.CalibrationImporter.CurrentMode.Confirmed = False

                Me.Close()

        End Select
    End Sub

    ''' <summary>
    ''' Derives gain and offset constants from a raw range and the engineering values wanted at its
    ''' ends. If either span is zero it returns at once and leaves all four ByRef arguments as the
    ''' caller passed them. Otherwise lg2 is 0, lg1/lo2 equals the slope and lo1/lo2 equals
    ''' EngVdiMinBin. Example: raw 0..255 to 0..510 gives lg1=2, lo1=0, lg2=0, lo2=1; raw 0..255 to
    ''' 0..25.5 gives slope 0.1, so lg1=1, lo2=10, lo1=0.
    ''' </summary>
    Public Sub Ricava_conv_lineare_da_limiti(ByVal MinBinV As Long, ByVal MaxBinV As Long, _
                                             ByVal EngVdiMinBin As Double, ByVal EngVdiMaxBin As Double, _
                                             ByRef lg1 As Double, ByRef lo1 As Double, ByRef lg2 As Double, ByRef lo2 As Double)
        Dim Numer As Double
        ' Trattamento preliminare
        Dim DiffIng As Double = EngVdiMaxBin - EngVdiMinBin
        If DiffIng = 0 Then Exit Sub
        ' prende un'altra coppia di valori: limiti di calibrazione impostati
        Dim DiffBin As Double = MaxBinV - MinBinV
        If DiffBin = 0 Then Exit Sub

        ' allinea gli estremi degli intervalli e calcola le costanti
        lg2 = 0
        lo2 = 1
        lg1 = DiffIng / DiffBin
        lo1 = EngVdiMinBin
        ' Any slope below 1, including a negative one, is stored as gain 1 with its reciprocal in
        ' lo2, and the offset is scaled by that factor. Example: 10 down to 0 over 0..255 gives
        ' lo2=-25.5, lo1=-255.
        If lg1 < 1 Then
            Numer = 1 / lg1
            lg1 = 1
            lo2 = Numer
            lo1 = EngVdiMinBin * lo2
        End If
    End Sub

    ''' <summary>
    ''' Single entry point used after the limits are recomputed; it only forwards to the chart
    ''' rebuild.
    ''' </summary>
    Private Sub AggiornaSerieIng()
        VisualizzaIngScala()
    End Sub

    ''' <summary>
    ''' Converts every raw code of the selected width through the scaling stored in the current row
    ''' and plots the result as points. The constructor arguments other than the four row constants
    ''' are fixed for this preview.
    ''' </summary>
    Private Sub VisualizzaIngScala()
        Dim bytes As Byte
        Dim segnato As Boolean
        Dim MinPreview As Double
        Dim MaxPreview As Double

        Dim scaler As GallaNor.ScaleConverter = New GallaNor.ScaleConverter(
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G1")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O1")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G2")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O2")),
            1.0, 0.0, 1, 0, 0, 0, 0)

        ' These parse the text boxes and the combo, so the method expects RicalcolaPreviewScala to
        ' have filled them with numbers first.
        MinPreview = CDbl(Me.ScalingPreviewMin.Text)
        MaxPreview = CDbl(Me.ScalingPreviewMax.Text)
        bytes = CByte(Me.ScalingPreviewBytesCombo.Text)
        segnato = Me.ScalingPreviewSigned.Checked

        ' One point per raw code: 1 byte gives 256 points and 2 bytes give 65536.
        Dim NumPunti As Integer = CInt(Math.Pow(256, bytes))
        ' Start values are the opposite extremes, so the first finite value replaces both.
        Dim MinIng As Double = Double.MaxValue
        Dim MaxIng As Double = Double.MinValue
        Dim ValoriIng(NumPunti - 1) As Double
        Dim ValoriBin(NumPunti - 1) As Double
        Dim ValoreBin As Double

        Dim i As Integer
        For i = 0 To NumPunti - 1
            If segnato Then
                ValoriBin(i) = CInt(i - NumPunti / 2)
            Else
                ValoriBin(i) = i
            End If
        Next

        ' In signed mode code j stands for j - NumPunti/2; for 1 byte, j=0 is -128 and j=255 is
        ' 127. The plot X stays j, so the signed range appears shifted to 0..NumPunti-1.
        For j As Integer = 0 To NumPunti - 1
            If segnato Then
                ValoreBin = j - NumPunti / 2
            Else
                ValoreBin = j
            End If
            Dim ValoreIng As Double = scaler.BintoingDouble_X(ForcePositive(ValoreBin, bytes, segnato), bytes, segnato)
            ' Infinite results are plotted at the Double extremes but kept out of MinIng/MaxIng,
            ' so one division blow-up does not flatten the Y range. A NaN fails both comparisons
            ' and leaves the range unchanged.
            If Not Double.IsInfinity(ValoreIng) Then
                ValoriIng(j) = ValoreIng
                If ValoreIng < MinIng Then MinIng = ValoreIng
                If ValoreIng > MaxIng Then MaxIng = ValoreIng
            ElseIf Double.IsPositiveInfinity(ValoreIng) Then
                ValoriIng(j) = Double.MaxValue
            ElseIf Double.IsNegativeInfinity(ValoreIng) Then
                ValoriIng(j) = Double.MinValue
            End If
        Next

        ' Double.MinValue is -Double.MaxValue, so this is true when no finite value was found. In
        ' that case the old series is removed and nothing is drawn.
        If Math.Abs(MinIng) = Double.MaxValue Or Math.Abs(MaxIng) = Double.MaxValue Then
            If useLC Then
                If GraficoL IsNot Nothing Then
                    If GraficoL.ViewXY.FreeformPointLineSeries.Count > 0 Then GraficoL.ViewXY.FreeformPointLineSeries.Clear()
                End If
            End If
        Else
            If useLC Then
                ' BeginUpdate/EndUpdate batch the clear, axis and series changes into one redraw.
                GraficoL.BeginUpdate()
                If GraficoL.ViewXY.FreeformPointLineSeries.Count > 0 Then GraficoL.ViewXY.FreeformPointLineSeries.Clear()

                ' The X axis spans code indexes and the Y axis spans the finite engineering range
                ' found above.
                Dim AsseX As AxisX = GraficoL.ViewXY.XAxes(0)
                AsseX.Minimum = 0
                AsseX.Maximum = NumPunti
                AsseX.ValueType = CType(1, AxisValueType)
                AsseX.ScrollMode = XAxisScrollMode.None
                AsseX.Title.Visible = False
                AsseX.LabelsVisible = True
                AsseX.LabelsColor = Color.Black

                Dim AsseY As AxisY = GraficoL.ViewXY.YAxes(0)
                AsseY.Minimum = MinIng
                AsseY.Maximum = MaxIng
                AsseY.ValueType = CType(1, AxisValueType)
                AsseY.Title.Visible = False
                AsseY.LabelsVisible = True
                AsseY.LabelsColor = Color.Black

                ' Points are drawn unfilled with a yellow border and no connecting line, which
                ' keeps 65536 points readable.
                Dim Serie As New FreeformPointLineSeries(GraficoL.ViewXY, AsseX, GraficoL.ViewXY.YAxes(0))
                Serie.Title.Visible = False
                Serie.Title.Color = Serie.LineStyle.Color
                Serie.LineVisible = False
                Serie.PointsVisible = True
                Serie.PointStyle.Shape = CType(7, Shape)
                Serie.PointStyle.Color1 = Color.Transparent
                Serie.PointStyle.Color2 = Color.Transparent
                Serie.PointStyle.BorderColor = Color.Yellow
                Serie.PointStyle.BorderWidth = 1
                Serie.PointStyle.Height = 3
                Serie.PointStyle.Width = 3
                Serie.PointStyle.Angle = 0
                Serie.AllowUserInteraction = False
                ' After the Clear above, this is the only series, so index 0 below refers to it.
                GraficoL.ViewXY.FreeformPointLineSeries.Add(Serie)

                GraficoL.ViewXY.AxisLayout.AutoAdjustMargins = False
                GraficoL.ViewXY.AxisLayout.XAxisAutoPlacement = CType(2, XAxisAutoPlacement)
                GraficoL.ViewXY.AxisLayout.XAxisAutoPlacement = CType(2, XAxisAutoPlacement)
                GraficoL.ViewXY.Margins = New Padding(80, 80, 30, 30)

                Dim NumPuntiSerie As Integer = NumPunti
                ' SeriesPoint is a structure, so after Array.Resize the fields of each element can
                ' be set in place.
                Dim Punti(-1) As SeriesPoint
                Array.Resize(Punti, NumPuntiSerie)
                For k As Integer = 0 To NumPuntiSerie - 1
                    Punti(k).X = k
                    Punti(k).Y = ValoriIng(k)
                Next
                GraficoL.ViewXY.FreeformPointLineSeries(0).Points = Punti
                ' The range is set again after the points are assigned, with one extra unit on the
                ' right so the last point is not on the edge.
                GraficoL.ViewXY.XAxes(0).SetRange(0, NumPuntiSerie + 1)
                GraficoL.ViewXY.YAxes(0).SetRange(MinIng, MaxIng)
                GraficoL.Refresh()
                GraficoL.EndUpdate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to user changes; RicalcolaPreviewScala disables the combo and clears
    ''' Inizializzato while it changes the selection itself.
    ''' </summary>
    Private Sub ScalingPreviewBytesCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScalingPreviewBytesCombo.SelectedIndexChanged
        If Not Me.Inizializzato Then Exit Sub
        If Not Me.ScalingPreviewBytesCombo.Enabled Then Exit Sub
        RicalcolaPreviewScala()
    End Sub

    ''' <summary>
    ''' Same guards as the byte combo, so the recalculation's own updates do not re-enter it.
    ''' </summary>
    Private Sub ScalingPreviewSigned_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScalingPreviewSigned.CheckedChanged
        If Not Me.Inizializzato Then Exit Sub
        If Not Me.ScalingPreviewSigned.Enabled Then Exit Sub
        RicalcolaPreviewScala()
    End Sub

    ''' <summary>
    ''' Recomputes the engineering min and max reachable with the stored scaling for the chosen
    ''' width and signedness, writes them and their raw positions into the preview fields, then
    ''' redraws the chart. It exits while the form is disabled, which happens while Inizializza and
    ''' AggiornaScaleDaLimiti write the inputs, and until the editor reports scalings as bound.
    ''' </summary>
    Public Sub RicalcolaPreviewScala()

        If Not Me.Enabled Then Exit Sub
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound Then Exit Sub


        ' Check scaling minima e masssima libere o fisse
        Me.ScalingPreviewMin.Enabled = Not Me.ScalingPreviewSigned.Checked
        ' The limit boxes are editable only in unsigned mode. Pressing Enter there to derive
        ' constants from limits is therefore possible only for unsigned ranges.
        Me.ScalingPreviewMax.Enabled = Not Me.ScalingPreviewSigned.Checked

        ' Inizializzato and the control Enabled flags are lowered so the selection change below
        ' cannot fire the change handlers back into this method.
        Dim InizializzatoTemp As Boolean = Me.Inizializzato
        Me.Inizializzato = False

        Me.ScalingPreviewBytesCombo.Enabled = False
        Me.ScalingPreviewSigned.Enabled = False

        ' With no selection the combo text is empty, so the first entry is forced before the width
        ' is read.
        If Me.ScalingPreviewBytesCombo.SelectedIndex < 0 Then
            Me.ScalingPreviewBytesCombo.SelectedIndex = 0
            Me.ScalingPreviewBytesCombo.Refresh()
        End If

        ' Val returns 0 for non-numeric text, and 0 is promoted to 1 byte so the ranges below are
        ' never empty.
        Dim bytes As Byte = CByte(Val(Me.ScalingPreviewBytesCombo.Text))

        If bytes = 0 Then bytes = 1

        Dim MaxBinOff As ULong = CULng(Math.Pow(256, bytes))

        Dim scaloriSegnati As Boolean = ScalingPreviewSigned.Checked
        Dim MinIng As Double
        Dim MaxIng As Double

        Dim PosMinIng As ULong
        Dim PosMaxIng As ULong
        Dim oldForceBreakPointBinFields As Boolean = False

        Dim scaler As GallaNor.ScaleConverter = New GallaNor.ScaleConverter(
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G1")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O1")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G2")),
            CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O2")),
            1.0, 0.0, 1, 0, 0, 0, 0)

        ' MinIng/MaxIng receive the extreme engineering values and PosMinIng/PosMaxIng receive the
        ' raw positions where they occur.
        MinMaxIngCalcolato(scaler,
                           bytes,
                           0,
                           scaloriSegnati,
                           oldForceBreakPointBinFields,
                           MinIng,
                           MaxIng,
                           PosMinIng,
                           PosMaxIng)

        Me.LabeldBMin.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmScalingEdit", "LABEL_MIN", Nothing)
        Me.LabeldBMax.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmScalingEdit", "LABEL_MAX", Nothing)
        ' Str puts a leading space before non-negative numbers, and Trim removes it before the
        ' brackets are added.
        Me.xdmin.Text = "[" + Trim(Str(PosMinIng)) + "]"
        Me.xdmax.Text = "[" + Trim(Str(PosMaxIng)) + "]"
        ' These overwrite whatever the user typed. Limits typed without pressing Enter are
        ' therefore replaced by the values implied by the stored scaling.
        Me.ScalingPreviewMin.Text = NUM_to_STRINGA_decimali_significativi(MinIng, 10, ".")
        Me.ScalingPreviewMax.Text = NUM_to_STRINGA_decimali_significativi(MaxIng, 10, ".")

        Me.ScalingPreviewBytesCombo.Enabled = True
        Me.ScalingPreviewSigned.Enabled = True

        ' Runs after the text boxes and combo are filled, because VisualizzaIngScala parses them.
        AggiornaSerieIng()

        Me.Inizializzato = InizializzatoTemp

    End Sub

    Public Sub Chiudi()

    End Sub

    ''' <summary>
    ''' Prepares the dialog for the row in CurrentMode. Confirmed starts False so that any close
    ''' other than OK reports a cancel. The row constants are loaded while the form is disabled and
    ''' Inizializzato is still False, so no save or recalculation fires. The first preview is built
    ''' before Inizializzato is set.
    ''' </summary>
    Public Sub Inizializza()

        DeviceCalibration.CalibrationImporter.CurrentMode.Confirmed = False

        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)

        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, _
       Generico.SharedVars.Extern_LinguaSel, _
       Me, Me.Name, True)

        Me.ToolTip1.SetToolTip(Me.ScalingPreviewMin, VoceDiDatabaseMenu(Generico.SharedVars, "frmScalingEdit", "TOOLTIP_LIMITSTOSCALING", Nothing))
        Me.ToolTip1.SetToolTip(Me.ScalingPreviewMax, VoceDiDatabaseMenu(Generico.SharedVars, "frmScalingEdit", "TOOLTIP_LIMITSTOSCALING", Nothing))

        ' Disabling the form makes RicalcolaPreviewScala exit if it is reached while the inputs
        ' are being filled.
        Me.Enabled = False

        Me.SCALING_G1_DI.Value = CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G1"))
        Me.SCALING_O1_DI.Value = CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O1"))
        Me.SCALING_G2_DI.Value = CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("G2"))
        Me.SCALING_O2_DI.Value = CDbl(DeviceCalibration.CalibrationImporter.CurrentMode.Row("O2"))

        Me.Enabled = True

        ' Inizializzato is still False here, so the combo and checkbox changes made during this
        ' first preview cannot trigger it again.
        RicalcolaPreviewScala()

        Me.Inizializzato = True

    End Sub

    Private Sub SCALING_G1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SCALING_G1.KeyDown

    End Sub

    Private Sub SCALING_G1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G1.LostFocus

    End Sub

    Private Sub SCALING_G1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G1.TextChanged

    End Sub

    Private Sub SCALING_O1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SCALING_O1.KeyDown

    End Sub

    Private Sub SCALING_O1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O1.LostFocus

    End Sub

    Private Sub SCALING_O1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O1.TextChanged

    End Sub

    Private Sub SCALING_G2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SCALING_G2.KeyDown

    End Sub

    Private Sub SCALING_G2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G2.LostFocus
    End Sub

    Private Sub SCALING_G2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G2.TextChanged
    End Sub

    Private Sub SCALING_O2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SCALING_O2.KeyDown

    End Sub

    Private Sub SCALING_O2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O2.LostFocus

    End Sub

    Private Sub SCALING_O2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O2.TextChanged

    End Sub

    ''' <summary>
    ''' Refreshes calibration rows that refer to the scaling with this ID. The scan covers every
    ''' table whose name contains "Calibration" except the scalings table itself. It checks the
    ''' variable column and up to three breakpoint columns, skipping rows whose matching part uses a
    ''' formula. A row that matches in several columns is recalculated once per match.
    ''' </summary>
    Public Sub RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(ByVal IDScalatura As String)
        'Dice che bisogna fare il ricalcolo dei min e max delle tabelle e delle variabili associate al parametro
        Dim td As DataTable
        For Each td In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            If td.TableName <> "CalibrationScalings" Then
                If td.TableName.Contains("Calibration") Then
                    If td.Columns.Contains("Var_ScalingID") Then
                        For Each DtR As DataRow In td.Rows
                            ' se il parametro di scalatura è uguale all id della riga
                            If LandaVik.StringModule.StringaNonNull(DtR, "Var_ScalingID") = IDScalatura _
                            And Not RowUsesFormula(DtR, "Var_") Then
                                'E Non è Formula allora ricalcolo i suoi valori minimo e massimo
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(DtR)
                            End If
                        Next
                    End If

                    If td.Columns.Contains("BreakPoint1_ScalingID") Then
                        For Each DtR As DataRow In td.Rows
                            ' se il parametro di scalatura è uguale all id della riga
                            If LandaVik.StringModule.StringaNonNull(DtR, "BreakPoint1_ScalingID") = IDScalatura _
                            And Not RowUsesFormula(DtR, "BreakPoint1") Then
                                'E Non è Formula allora ricalcolo i suoi valori minimo e massimo
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(DtR)
                            End If
                        Next
                    End If

                    If td.Columns.Contains("BreakPoint2_ScalingID") Then
                        For Each DtR As DataRow In td.Rows
                            ' se il parametro di scalatura è uguale all id della riga
                            If LandaVik.StringModule.StringaNonNull(DtR, "BreakPoint2_ScalingID") = IDScalatura _
                            And Not RowUsesFormula(DtR, "BreakPoint2") Then
                                'E Non è Formula allora ricalcolo i suoi valori minimo e massimo
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(DtR)
                            End If
                        Next
                    End If

                    If td.Columns.Contains("BreakPoint3_ScalingID") Then
                        For Each DtR As DataRow In td.Rows
                            ' se il parametro di scalatura è uguale all id della riga
                            If LandaVik.StringModule.StringaNonNull(DtR, "BreakPoint3_ScalingID") = IDScalatura _
                            And Not RowUsesFormula(DtR, "BreakPoint3") Then
                                'E Non è Formula allora ricalcolo i suoi valori minimo e massimo
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(DtR)
                            End If
                        Next
                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enter applies the typed limits. FacendoAumenti stays set while the input values are
    ''' rewritten, so the ValueChanged handlers skip their own saves.
    ''' </summary>
    Private Sub ScalingPreviewMin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScalingPreviewMin.KeyDown

        If e.KeyCode <> System.Windows.Forms.Keys.Enter Then Exit Sub
        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True

        AggiornaScaleDaLimiti()

        FacendoAumenti = False
    End Sub

    ''' <summary>
    ''' Re-entrancy guard shared by the Enter handlers and the four ValueChanged handlers: while it
    ''' is set, value changes made by code are not saved or propagated a second time.
    ''' </summary>
    Private FacendoAumenti As Boolean

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'ricalcola la scala dai limiti di preview e poi ricalcola le preview
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub AggiornaScaleDaLimiti()
        'calcola dati i byte il massimo e il minimo binari
        Dim bytes As Byte = CByte(Val(Me.ScalingPreviewBytesCombo.Text))
        ' Example: 1 byte unsigned gives raw 0..255; signed gives -128..127.
        If bytes = 0 Then bytes = 1
        Dim BinDMin As Long
        Dim BinDMax As Long

        If Me.ScalingPreviewSigned.Checked = False Then
            BinDMin = 0
            BinDMax = CLng(Math.Pow(256, bytes) - 1)
        Else
            BinDMin = -CLng(Math.Pow(256, bytes) / 2)
            BinDMax = CLng(Math.Pow(256, bytes) / 2 - 1)
        End If

        ' The current constants are read first because Ricava_conv_lineare_da_limiti leaves them
        ' unchanged when either span is zero, and they are then written back as they were.
        Dim g1 As Double = CDbl(Me.SCALING_G1_DI.Value)
        Dim o1 As Double = CDbl(Me.SCALING_O1_DI.Value)
        Dim g2 As Double = CDbl(Me.SCALING_G2_DI.Value)
        Dim o2 As Double = CDbl(Me.SCALING_O2_DI.Value)

        Ricava_conv_lineare_da_limiti(BinDMin, BinDMax, Val(Me.ScalingPreviewMin.Text), Val(Me.ScalingPreviewMax.Text), g1, o1, g2, o2)

        Dim VarTableNames As New List(Of String)
        ' Disabling the form makes the RicalcolaPreviewScala calls reached from the value setters
        ' exit early. When this runs from the Enter handlers, FacendoAumenti also stops the
        ' ValueChanged saves, so each value is saved explicitly below.
        Me.Enabled = False 'NO Perchè cambiano i valori in risposta e rientra

        Me.SCALING_G1_DI.Value = g1
        Me.SCALING_O1_DI.Value = o1
        Me.SCALING_G2_DI.Value = g2
        Me.SCALING_O2_DI.Value = o2
        DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_G1_DI, False, "", False, True)
        DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_O1_DI, False, "", False, True)
        DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_G2_DI, False, "", False, True)
        DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_O2_DI, False, "", False, True)

        Me.Enabled = True

        ' Propagation happens after all four values are saved, so dependent rows and the preview
        ' see the complete new scaling.
        With DeviceCalibration.CalibrationImporter.CurrentMode.Row
            RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(.Item("ID")))
            RicalcolaPreviewScala()
            DeviceCalibration.CalibrationImporter.MarkInvalidDoubleInputPairs(Me.SCALING_G1_DI,
                                      Me.SCALING_O1_DI,
                                      Me.SCALING_G2_DI,
                                      Me.SCALING_O2_DI,
                                      CInt(.Item("Type")))
        End With
    End Sub

    ''' <summary>
    ''' Leaving a limit box without Enter restores the limits computed from the stored scaling,
    ''' discarding the typed value.
    ''' </summary>
    Private Sub ScalingPreviewMin_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScalingPreviewMin.LostFocus

        RicalcolaPreviewScala()
    End Sub

    Private Sub ScalingPreviewMax_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScalingPreviewMax.LostFocus
        RicalcolaPreviewScala()
    End Sub

    Private Sub ScalingPreviewMax_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScalingPreviewMax.KeyDown
        If e.KeyCode <> System.Windows.Forms.Keys.Enter Then Exit Sub
        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True
        AggiornaScaleDaLimiti()

        FacendoAumenti = False
    End Sub

    Private Sub ScalingPreviewMin_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScalingPreviewMin.TextChanged

    End Sub

    ''' <summary>
    ''' Cancel button: the close reports the edit as not accepted.
    ''' </summary>
    Private Sub cmd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_1.Click

        DeviceCalibration.CalibrationImporter.CurrentMode.Confirmed = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' OK button: the only path here that sets Confirmed to True before closing.
    ''' </summary>
    Private Sub cmd_ok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_0.Click

        DeviceCalibration.CalibrationImporter.CurrentMode.Confirmed = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Polls a shared close-request flag and closes the dialog when it is set.
    ''' </summary>
    Private Sub RefreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
      RefreshTimer.Tick
        If WindowMessaging.WindowMessageStateModule._closeRequested Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' SystemEvents.PowerModeChanged is a static event, so the handler must be removed here or the
    ''' closed form stays referenced and keeps receiving callbacks.
    ''' </summary>
    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RefreshTimer.Stop()
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

        Me.Chiudi()
    End Sub

    ''' <summary>
    ''' Restores position and size on the first show only, then copies the window state from the
    ''' form recorded in the shared variables.
    ''' </summary>
    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Not Me.Visible Then Exit Sub
        If Not Me.DaCaricare Then Exit Sub
        DaCaricare = False
        Generico.ReloadFormPositionSizeState(Me)
        Me.WindowState = Generico.SharedVars.CurrentForm.WindowState

    End Sub

    Private Sub S2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label19.Click

    End Sub

    ''' <summary>
    ''' After initialisation, each user change is saved to the row. Only when the save reports
    ''' success does the change reach dependent rows, the preview and the check of invalid value
    ''' pairs. FacendoAumenti stops changes made during this handling from repeating it.
    ''' </summary>
    Private Sub SCALING_G1_DI_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G1_DI.ValueChanged
        If Not Me.Inizializzato Then Exit Sub
        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True
        Dim LastRowToCheck As New List(Of String)
        If DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_G1_DI, False, "", False, True) Then

            'Controlla ed aggiorna linee scala formula in formCalibration
            With DeviceCalibration.CalibrationImporter.CurrentMode.Row
                RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(.Item("ID")))
                RicalcolaPreviewScala()
                DeviceCalibration.CalibrationImporter.MarkInvalidDoubleInputPairs(Me.SCALING_G1_DI,
                            Me.SCALING_O1_DI,
                            Me.SCALING_G2_DI,
                            Me.SCALING_O2_DI,
                            CInt(.Item("Type")))
            End With

        End If


        FacendoAumenti = False
    End Sub

    ''' <summary>
    ''' Same sequence as for G1, applied to O2.
    ''' </summary>
    Private Sub SCALING_O2_DI_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O2_DI.ValueChanged
        If Not Me.Inizializzato Then Exit Sub
        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True
        Dim LastRowToCheck As New List(Of String)
        If DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_O2_DI, False, "", False, True) Then

            'Controlla ed aggiorna linee scala formula in formCalibration
            With DeviceCalibration.CalibrationImporter.CurrentMode.Row
                RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(.Item("ID")))
                RicalcolaPreviewScala()
                DeviceCalibration.CalibrationImporter.MarkInvalidDoubleInputPairs(Me.SCALING_G1_DI,
                                  Me.SCALING_O1_DI,
                                  Me.SCALING_G2_DI,
                                  Me.SCALING_O2_DI,
                                  CInt(.Item("Type")))
            End With

        End If


        FacendoAumenti = False
    End Sub

    ''' <summary>
    ''' Same sequence as for G1, applied to O1.
    ''' </summary>
    Private Sub SCALING_O1_DI_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_O1_DI.ValueChanged
        If Not Me.Inizializzato Then Exit Sub

        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True
        Dim LastRowToCheck As New List(Of String)
        If DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_O1_DI, False, "", False, True) Then

            'Controlla ed aggiorna linee scala formula in formCalibration
            With DeviceCalibration.CalibrationImporter.CurrentMode.Row
                RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(.Item("ID")))
                RicalcolaPreviewScala()
                DeviceCalibration.CalibrationImporter.MarkInvalidDoubleInputPairs(Me.SCALING_G1_DI,
                                  Me.SCALING_O1_DI,
                                  Me.SCALING_G2_DI,
                                  Me.SCALING_O2_DI,
                                  CInt(.Item("Type")))
            End With

        End If

        FacendoAumenti = False

    End Sub

    ''' <summary>
    ''' Same sequence as for G1, applied to G2.
    ''' </summary>
    Private Sub SCALING_G2_DI_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SCALING_G2_DI.ValueChanged
        If Not Me.Inizializzato Then Exit Sub
        If Me.FacendoAumenti Then Exit Sub
        FacendoAumenti = True
        Dim LastRowToCheck As New List(Of String)
        If DeviceCalibration.CalibrationImporter.SaveDoubleInputValue(DeviceCalibration.CalibrationImporter.CurrentMode.Row, SCALING_G2_DI, False, "", False, True) Then

            'Controlla ed aggiorna linee scala formula in formCalibration
            With DeviceCalibration.CalibrationImporter.CurrentMode.Row
                RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(.Item("ID")))
                RicalcolaPreviewScala()
                DeviceCalibration.CalibrationImporter.MarkInvalidDoubleInputPairs(Me.SCALING_G1_DI,
                              Me.SCALING_O1_DI,
                              Me.SCALING_G2_DI,
                              Me.SCALING_O2_DI,
                              CInt(.Item("Type")))
            End With

        End If

        FacendoAumenti = False
    End Sub
End Class
End Namespace
