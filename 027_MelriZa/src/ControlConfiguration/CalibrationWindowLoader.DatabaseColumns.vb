' Copies a window's drawing into a bitmap that is scaled to fit a maximum side length, changes a
' database password through the LorneDor library, and maps control settings between DataTable
' columns and CtrlWinClass properties. Each Add*Columns helper adds typed columns to the named
' table of a DataSet, and most have a Load* partner that reads those columns from a DataRow back
' into a CtrlWinClass instance. The columns must be in a row's table before the loader runs,
' because most reads are unconditional. A few loaders check whether a column exists, supply
' defaults and clamp values into fixed ranges. Debug builds can dump bitmaps as JPEG files.
#Region "Imports"

Imports System.Drawing.Imaging
Imports GallaNor
Imports IxneLor
Imports VallaLin

Imports System.Drawing.Printing
Imports Nevron.Chart
Imports Nevron.Chart.WinForm.Controls
Imports Nevron.Chart.WinForm.DataSources
Imports Nevron.Chart.WinForm.Shapes
Imports ECTDbClassLibrary
Imports App.Devices
#End Region

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

#Region "API"

    ''' <summary>
    ''' Renders the window behind ctl1 into the device context ctl2 by passing both, plus two fixed
    ''' values, to SuperSendMessage. CaptureControlImage passes the control's window handle as ctl1
    ''' and a memory bitmap's HDC as ctl2.
    ''' </summary>
    Public Sub ChartCopy(ByRef ctl1 As IntPtr, ByRef ctl2 As IntPtr)
        Dim h As Integer

        ' Locking updates on the desktop window holds back screen repainting while the parent's
        ' visibility may be switched. The lock is lifted by LockWindowUpdate(0) at the end. Win32
        ' allows only one locked window at a time.
        LockWindowUpdate(GetDesktopWindow())
        ' A zero result means there is no parent, so the visibility handling is skipped and wasVis
        ' stays False.
        h = GetParent(ctl1)
        Dim wasVis As Boolean
        If (h <> 0) Then
            ' The parent's visibility is remembered so the second ShowWindow call happens only
            ' when this routine changed it.
            wasVis = IsWindowVisible(h) <> 0
            If Not (wasVis) Then
                ShowWindow(h, 5)
            End If
        End If
        ' The message is sent while the parent is in its temporarily changed state and the desktop
        ' is locked. The visibility change is undone straight after.
        SuperSendMessage(ctl1, &H317, ctl2, &H36)
        If h > 0 Then
            If Not wasVis Then
                ShowWindow(h, 0)
            End If
        End If
        LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' Fills bmp with an image of ctl whose longer side is at most dim_, keeping the aspect ratio.
    ''' Controls smaller than dim_ keep their size. When the width or height is zero it returns
    ''' False at once and bmp is left as it was.
    ''' </summary>
    Public Function CaptureControlImage(ByVal ctl As System.Windows.Forms.Control, ByRef bmp As Bitmap, ByVal dim_ As Integer) As Boolean
        Dim srcg As Graphics = ctl.CreateGraphics()
        Dim l_sx As Integer
        Dim l_sy As Integer
        Dim sx As Integer = ctl.Width
        Dim sy As Integer = ctl.Height

        If sx = 0 Or sy = 0 Then Return False
        '-------------
        If sx > sy Then
            If sx > dim_ Then l_sx = dim_ Else l_sx = sx
            ' Example: 800x400 with dim_ 200 gives l_sx 200, and sy / sx is the Double 0.5, so
            ' l_sy is 100. The product is rounded when it is stored in the Integer, so 300x200
            ' with dim_ 100 gives 100x67.
            l_sy = l_sx * (sy / sx)
        Else
            ' Square controls take this branch. For example, 150x150 with dim_ 200 stays 150x150.
            If sy > dim_ Then l_sy = dim_ Else l_sy = sy
            l_sx = l_sy * (sx / sy)
        End If
        '-------------
        Dim bmis As New Bitmap(sx, sy)
        ' The full-size bitmap is the drawing target for ChartCopy and then the source of the
        ' StretchBlt. Its HDC is held until the copy below has finished.
        Dim sg As Graphics = Graphics.FromImage(bmis)
        Dim sdc As IntPtr = sg.GetHdc
        Dim ctlHdc As IntPtr = ctl.Handle
        ' The control's window handle is passed where ChartCopy expects the source. The capture
        ' comes from the window's own drawing, not from what is visible on screen.
        ChartCopy(ctlHdc, sdc)
        '-------------
        bmp = New Bitmap(l_sx, l_sy)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim hdc As IntPtr = g.GetHdc
        ' Scales the whole sx by sy source rectangle into the l_sx by l_sy target in one call,
        ' using the fixed raster code &HCC0020.
        StretchBlt(hdc, 0, 0, l_sx, l_sy, sdc, 0, 0, sx, sy, &HCC0020)
        ' While an HDC obtained from a Graphics is held, GDI+ calls on that Graphics fail. Both
        ' handles are released once the scaled copy is done.
        g.ReleaseHdc(hdc)
        sg.ReleaseHdc(sdc)
        Return True
    End Function

    ''' <summary>
    ''' Performs the same steps and gives the same results as CaptureControlImage. A change made to
    ''' one of the two is not carried over to the other.
    ''' </summary>
    Public Function CaptureControlImageDuplicate(ByVal ctl As System.Windows.Forms.Control, ByRef bmp As Bitmap, ByVal dim_ As Integer) As Boolean
        Dim srcg As Graphics = ctl.CreateGraphics()
        Dim l_sx As Integer
        Dim l_sy As Integer
        Dim sx As Integer = ctl.Width
        Dim sy As Integer = ctl.Height

        If sx = 0 Or sy = 0 Then Return False
        '-------------
        If sx > sy Then
            If sx > dim_ Then l_sx = dim_ Else l_sx = sx
            l_sy = l_sx * (sy / sx)
        Else
            If sy > dim_ Then l_sy = dim_ Else l_sy = sy
            l_sx = l_sy * (sx / sy)
        End If
        '-------------
        Dim bmis As New Bitmap(sx, sy)
        Dim sg As Graphics = Graphics.FromImage(bmis)
        Dim sdc As IntPtr = sg.GetHdc
        Dim ctlHdc As IntPtr = ctl.Handle
        ' As in CaptureControlImage, the window handle of ctl is the source and the full-size
        ' bitmap's HDC is the target.
        ChartCopy(ctlHdc, sdc)
        '-------------
        bmp = New Bitmap(l_sx, l_sy)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim hdc As IntPtr = g.GetHdc
        StretchBlt(hdc, 0, 0, l_sx, l_sy, sdc, 0, 0, sx, sy, &HCC0020)
        g.ReleaseHdc(hdc)
        sg.ReleaseHdc(sdc)
        Return True
    End Function

    ''' <summary>
    ''' Opens DbFileName through a fresh LorneDor.EFITBaseNET instance and then calls
    ''' ELVENODtbSetNewParola with ParolaDB and dbpsw. The routine returns nothing, so the caller
    ''' gets no success flag.
    ''' </summary>
    Public Sub ChangeDatabasePassword(ByVal DbFileName As String, ByVal dbpsw As String)
        Dim ParolaLetta As Boolean
        Dim ParolaDB As String
        Dim oEFITTB As New LorneDor.EFITBaseNET
        ParolaDB = ""
        LorneDor.ELVENODbModule.ELVENODbOpen(oEFITTB, DbFileName, ParolaLetta, ParolaDB, False, False)
        ' ParolaDB has been through ELVENODbOpen and is passed here as the first argument, with dbpsw
        ' as the second.
        oEFITTB.ELVENODtbSetNewParola(ParolaDB, dbpsw)
        ' The object is disposed: the module keeps no file open, so nothing more is closed.
        oEFITTB.Dispose()
    End Sub
#End Region

#Region "Codice XML per salvare DB"

    ''' <summary>
    ''' These columns are read back by LoadSliderSettings, which accepts a table that lacks any of
    ''' them.
    ''' </summary>
    Private Sub AddSliderManagementColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("CustomSliderManagement", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("SliderEnabled", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("SliderManualDisabling", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("SliderMaximumPercentageChange", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("SliderChangeImmediatelyApplied", System.Type.GetType("System.Boolean"))
    End Sub

    ''' <summary>
    ''' These columns are read back by LoadOrderAndPosition. LocationX and LocationY are stored as
    ''' plain integers that the loader scales.
    ''' </summary>
    Private Sub AddPositionColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("Order", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("LocationX", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("LocationY", System.Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' The stored location is multiplied by MdiController factors: X by DefaultPageRows and Y by
    ''' DefaultColumnCount. A row with LocationX 3 gives three times DefaultPageRows.
    ''' </summary>
    Private Sub LoadOrderAndPosition(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.OrdineScritturaPerLogStoreEChart = CInt(Dr("Order"))
        Ctw.ControlUnzoomedXPosition = CInt(Dr("LocationX")) * MdiController.DefaultPageRows
        Ctw.ControlUnzoomedYPosition = CInt(Dr("LocationY")) * MdiController.DefaultColumnCount
    End Sub

    ''' <summary>
    ''' These are String, Int32 and Double columns for device details. Columns.Add throws a
    ''' DuplicateNameException if the table already has a column with the same name.
    ''' </summary>
    Private Sub AddDeviceColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("DeviceName", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("FactoryName", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("Address", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("MemorySize", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("SourceVarType", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("EFIID", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("MinimumSamplingInterval", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("SamplingType", System.Type.GetType("System.Int32"))
    End Sub

    Private Sub AddAlignToDbColumn(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("AlignToDB", System.Type.GetType("System.Boolean"))
    End Sub

    ''' <summary>
    ''' Defines the columns that LoadCustomText reads. That loader treats only CustomAuxiliaryGain
    ''' and CustomAuxiliaryOffset as optional, so a table built without this helper fails on the
    ''' other reads.
    ''' </summary>
    Private Sub AddCustomTextColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("CustomTitle", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CustomDescription", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CustomUnit", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CustomNumeratorGain", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomNumeratorOffset", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomDenominatorGain", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomDenominatorOffset", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomAuxiliaryGain", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomAuxiliaryOffset", System.Type.GetType("System.Double"))
        'decimali
        Ds.Tables(TableName).Columns.Add("CustomFormat", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CustomMinimumValue", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomMaximumValue", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("CustomDataRepresentationType", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("UnitEnable", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("BitSequence", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("BitIndex", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("RedAlertRanges", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("YellowAlertRanges", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("OkRanges", System.Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Copies titles, scaling, limits, format, bit addressing and alert ranges from the row into
    ''' Ctw. A DBNull in any unconditionally read column makes the conversion throw an
    ''' InvalidCastException.
    ''' </summary>
    Private Sub LoadCustomText(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.CustomTitle = CStr(Dr("CustomTitle"))
        Ctw.CustomDescription = CStr(Dr("CustomDescription"))
        Ctw.CustomAuxiliaryText = CStr(Dr("CustomUnit"))
        Dim CustomNumeratorGain As Double = CDbl(Dr("CustomNumeratorGain"))
        Dim CustomNumeratorOffset As Double = CDbl(Dr("CustomNumeratorOffset"))
        Dim CustomDenominatorGain As Double = CDbl(Dr("CustomDenominatorGain"))
        Dim CustomDenominatorOffset As Double = CDbl(Dr("CustomDenominatorOffset"))
        ' The auxiliary pair defaults to gain 1 and offset 0 when the table has no such columns.
        Dim CustomAuxiliaryGain As Double = 1.0
        Dim CustomAuxiliaryOffset As Double = 0.0
        If Dr.Table.Columns.Contains("CustomAuxiliaryGain") Then CustomAuxiliaryGain = CDbl(Dr("CustomAuxiliaryGain"))
        If Dr.Table.Columns.Contains("CustomAuxiliaryOffset") Then CustomAuxiliaryOffset = CDbl(Dr("CustomAuxiliaryOffset"))
        ' A pair that is entirely zero is replaced by 1 and 0. For example, gain 0 with offset 0
        ' becomes 1 and 0, but gain 0 with offset 5 is kept as it is.
        If CustomAuxiliaryGain = 0 And CustomAuxiliaryOffset = 0 Then
            CustomAuxiliaryGain = 1.0
            CustomAuxiliaryOffset = 0.0
        End If
        ' The six values from the row are passed together with five fixed arguments, 1, 0, 0, 0,
        ' 0. The result replaces any ScaleConverter that Ctw already held.
        Ctw.CustomScaling = New GallaNor.ScaleConverter(CustomNumeratorGain, CustomNumeratorOffset, CustomDenominatorGain, CustomDenominatorOffset, CustomAuxiliaryGain, CustomAuxiliaryOffset, 1, 0, 0, 0, 0)
        Ctw.CustomFormat = CStr(Dr("CustomFormat"))
        Ctw.Custom_TEXTCONTROL_LimMaximum_ING_scaled = CDbl(Dr("CustomMaximumValue"))
        Ctw.Custom_TEXTCONTROL_LimMinimum_ING_scaled = CDbl(Dr("CustomMinimumValue"))
        Ctw.RepresentationAndControlType = CInt(Dr("CustomDataRepresentationType"))
        ' UMisEn holds an integer, so the Boolean column goes through BoolToInt01.
        Ctw.UMisEn = BoolToInt01(CBool(Dr("UnitEnable")))
        Ctw.BitSequence = CStr(Dr("BitSequence"))
        ' The Int32 column is widened to Long for BitIndex.
        Ctw.BitIndex = CLng(Dr("BitIndex"))

        Dim RedAlert, YellowAlert, OkAlert As String
        ' The row values are assigned to String by implicit conversion, so a DBNull here throws
        ' before SetRangeValuesFromStrings is reached.
        RedAlert = Dr("RedAlertRanges")
        YellowAlert = Dr("YellowAlertRanges")
        OkAlert = Dr("OkRanges")

        Ctw.SetRangeValuesFromStrings(RedAlert, YellowAlert, OkAlert)
    End Sub

    ''' <summary>
    ''' CommandHue is the only column here that LoadCommand treats as optional.
    ''' </summary>
    Private Sub AddCommandColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("CommandEnable", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("CommandValueON", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CommandValueOFF", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CommandImageType", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("CommandShortCut", System.Type.GetType("System.Int32"))
        'cmdIcona
        Ds.Tables(TableName).Columns.Add("CommandSize", System.Type.GetType("System.Int32"))
        'cmdIcona
        Ds.Tables(TableName).Columns.Add("CommandHue", System.Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Reads the command settings and forces CommandSize into 15 to 300 and CommandHue into 0 to
    ''' 360.
    ''' </summary>
    Private Sub LoadCommand(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.CommandEnabled = CBool(Dr("CommandEnable"))
        Ctw.CommandValue_ON = CStr(Dr("CommandValueON"))
        Ctw.CommandValue_OFF = CStr(Dr("CommandValueOFF"))
        ' The Int32 column is narrowed with CByte, so a stored value outside 0 to 255 throws an
        ' OverflowException.
        Ctw.CommandImage_Type = CByte(Dr("CommandImageType"))
        Ctw.CommandShortCutIndex = CInt(Dr("CommandShortCut"))
        'cmdIcona
        Ctw.CommandSize = CInt(Dr("CommandSize"))
        ' Example: a stored size of 10 becomes 15 and a size of 400 becomes 300. A size of 120 is
        ' kept.
        If Ctw.CommandSize < 15 Then
            Ctw.CommandSize = 15
        ElseIf Ctw.CommandSize > 300 Then
            Ctw.CommandSize = 300
        End If

        ' A table without CommandHue gives hue 0, which also lies within the clamp range below.
        If Dr.Table.Columns.Contains("CommandHue") Then
            Ctw.CommandHue = CInt(Dr("CommandHue"))
        Else
            Ctw.CommandHue = 0
        End If
        ' Example: a hue of -20 becomes 0 and a hue of 400 becomes 360.
        If Ctw.CommandHue < 0 Then
            Ctw.CommandHue = 0
        ElseIf Ctw.CommandHue > 360 Then
            Ctw.CommandHue = 360
        End If
    End Sub

    ''' <summary>
    ''' Each property is set only when its column exists. Otherwise Ctw keeps the value it already
    ''' had, so defaults set by the caller stay in force.
    ''' </summary>
    Private Sub LoadSliderSettings(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        If Dr.Table.Columns.Contains("CustomSliderManagement") Then
            Ctw.CustomSliderManagement = CBool(Dr("CustomSliderManagement"))
        End If
        '------------
        If Dr.Table.Columns.Contains("SliderEnabled") Then
            Ctw.SliderEnabled = CBool(Dr("SliderEnabled"))
        End If
        '------------
        If Dr.Table.Columns.Contains("SliderManualDisabling") Then
            Ctw.SliderNonAutomaticDisabling = CBool(Dr("SliderManualDisabling"))
        End If
        '------------
        If Dr.Table.Columns.Contains("SliderMaximumPercentageChange") Then
            Ctw.SliderMaximumPercentageChange = CInt(Dr("SliderMaximumPercentageChange"))
        End If
        '------------
        If Dr.Table.Columns.Contains("SliderChangeImmediatelyApplied") Then
            Ctw.SliderChangeInstantlyApplied = CBool(Dr("SliderChangeImmediatelyApplied"))
        End If
        '------------

    End Sub

    ''' <summary>
    ''' StripChartAutomaticMinimum and StripChartAutomaticMaximum are Double columns, although
    ''' LoadStripChart stores them into properties it fills with CBool.
    ''' </summary>
    Private Sub AddStripChartColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("StripChartRightAxisIsVisible", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("StripChartLeftAxisIsVisible", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("StripChartAutomaticMinimum", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("StripChartAutomaticMaximum", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("StripChartColor", System.Type.GetType("System.Int32"))
    End Sub

    Private Sub LoadStripChart(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.RightAxisIsVisible = CBool(Dr("StripChartRightAxisIsVisible"))
        Ctw.LeftAxisIsVisible = CBool(Dr("StripChartLeftAxisIsVisible"))
        ' CBool turns a nonzero Double into True and 0 into False. For example, 0.0 gives False
        ' and 2.5 gives True.
        Ctw.GraphAutomaticMinimum = CBool(Dr("StripChartAutomaticMinimum"))
        Ctw.GraphAutomaticMaximum = CBool(Dr("StripChartAutomaticMaximum"))
        Ctw.GraphColor = CInt(Dr("StripChartColor"))
    End Sub

    ''' <summary>
    ''' ControlHeight is the fallback size column for both LoadLedSettings and LoadGaugeSettings.
    ''' </summary>
    Private Sub AddLedThresholdColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("ControlHeight", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("LedColorID", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("ThresholdLowerExtreme", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("ThresholdUpperExtreme", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("ThresholdMinimumValue", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("ThresholdMaximumValue", System.Type.GetType("System.Double"))
    End Sub
    Private Sub LoadLedSettings(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)

        ' A LedSize column takes priority over ControlHeight. If the table has neither, the size
        ' Ctw already holds is kept but is still clamped below.
        If Dr.Table.Columns.Contains("LedSize") Then
            Ctw.LedOrGaugeOrCustomControlSize = CInt(Dr("LedSize"))
        ElseIf Dr.Table.Columns.Contains("ControlHeight") Then
            Ctw.LedOrGaugeOrCustomControlSize = CInt(Dr("ControlHeight"))
        End If
        ' The LED range is 15 to 300. For example, 10 becomes 15 and 350 becomes 300.
        If Ctw.LedOrGaugeOrCustomControlSize < 15 Then
            Ctw.LedOrGaugeOrCustomControlSize = 15
        ElseIf Ctw.LedOrGaugeOrCustomControlSize > 300 Then
            Ctw.LedOrGaugeOrCustomControlSize = 300
        End If

        Ctw.LedColorID = CShort(Dr("LedColorID"))
        Ctw.LedLimMaxIng = Convert.ToDouble(Dr("ThresholdMaximumValue"))
        Ctw.LedLimMinIng = Convert.ToDouble(Dr("ThresholdMinimumValue"))
        ' The two Boolean threshold columns go to LowerBound and UpperBound, while the Double
        ' columns go to the engineering limits above.
        Ctw.LowerBound = CBool(Dr("ThresholdLowerExtreme"))
        Ctw.UpperBound = CBool(Dr("ThresholdUpperExtreme"))
    End Sub

    ''' <summary>
    ''' The last three columns are added only when ExtendedGaugeEnabled is set. LoadGaugeSettings
    ''' checks that a column exists before it reads any of them.
    ''' </summary>
    Private Sub AddGaugePainterDbFields(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("GaugeDivider", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("GaugeDelay", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("GaugeMajor", System.Type.GetType("System.Double"))
        If ExtendedGaugeEnabled Then
            Ds.Tables(TableName).Columns.Add("GaugeAllowUserChange", System.Type.GetType("System.Boolean"))
            Ds.Tables(TableName).Columns.Add("GaugeType", System.Type.GetType("System.Int32"))
            Ds.Tables(TableName).Columns.Add("GaugeOrientation", System.Type.GetType("System.Int32"))
        End If
    End Sub
    ''' <summary>
    ''' The gauge size shares LedOrGaugeOrCustomControlSize with the LED loader, but here it is
    ''' clamped to a wider range of 130 to 500.
    ''' </summary>
    Private Sub LoadGaugeSettings(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)

        If Dr.Table.Columns.Contains("GaugeSize") Then
            Ctw.LedOrGaugeOrCustomControlSize = CInt(Dr("GaugeSize"))
        ElseIf Dr.Table.Columns.Contains("ControlHeight") Then
            Ctw.LedOrGaugeOrCustomControlSize = CInt(Dr("ControlHeight"))
        End If

        ' Example: 100 becomes 130, 600 becomes 500, and 200 is kept.
        If Ctw.LedOrGaugeOrCustomControlSize < 130 Then
            Ctw.LedOrGaugeOrCustomControlSize = 130
        ElseIf Ctw.LedOrGaugeOrCustomControlSize > 500 Then
            Ctw.LedOrGaugeOrCustomControlSize = 500
        End If

        ' GaugeDivider is clamped to 0 to 10000000. For example, -5 becomes 0.
        Ctw.GaugeRequestedDivider = CInt(Dr("GaugeDivider"))
        If Ctw.GaugeRequestedDivider < 0 Then
            Ctw.GaugeRequestedDivider = 0
        ElseIf Ctw.GaugeRequestedDivider > 10000000 Then
            Ctw.GaugeRequestedDivider = 10000000
        End If


        ' GaugeDelay is held within 0 to 1. For example, 1.5 becomes 1.0 and -0.2 becomes 0.
        Ctw.GaugeDelay = CDbl(Dr("GaugeDelay"))
        If Ctw.GaugeDelay < 0 Then
            Ctw.GaugeDelay = 0
        ElseIf Ctw.GaugeDelay > 1.0 Then
            Ctw.GaugeDelay = 1.0
        End If

        Ctw.GaugeMajor = CDbl(Dr("GaugeMajor"))
        If Ctw.GaugeMajor < 0 Then
            Ctw.GaugeMajor = 0
        ElseIf Ctw.GaugeMajor > 10000000 Then
            Ctw.GaugeMajor = 10000000
        End If

        ' The non-short-circuit And evaluates both tests. When ExtendedGaugeEnabled is off, a
        ' stored value is ignored and False is used even if the column exists.
        If Dr.Table.Columns.Contains("GaugeAllowUserChange") And ExtendedGaugeEnabled Then
            Ctw.Gauge_AllowUserChange = CBool(Dr("GaugeAllowUserChange"))
        Else
            Ctw.Gauge_AllowUserChange = False
        End If

        ' GaugeType is read only when the flag is on and the column exists. Otherwise it falls
        ' back to the enum value 0.
        If Dr.Table.Columns.Contains("GaugeType") And ExtendedGaugeEnabled Then
            Ctw.GaugeType = CType(Dr("GaugeType"), CtrlWinClass.GaugeTypeEnum)
        Else
            Ctw.GaugeType = 0
        End If

        ' Unlike the two settings above, orientation is read whenever the column exists,
        ' regardless of ExtendedGaugeEnabled.
        If Dr.Table.Columns.Contains("GaugeOrientation") Then
            Ctw.GaugeOrientation = CType(Dr("GaugeOrientation"), CtrlWinClass.GaugeOrientationEnum)
        Else
            Ctw.GaugeOrientation = 0
        End If

    End Sub

    ''' <summary>
    ''' Defines the slider binding columns. The default and the two binary limits are Int64 columns
    ''' that LoadSliderBinding converts to unsigned values.
    ''' </summary>
    Private Sub AddSliderColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("SliderID", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("DefaultBinaryValue", System.Type.GetType("System.Int64"))
        Ds.Tables(TableName).Columns.Add("SendDefaultValueWhenSliderIsDisabled", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("Orientation", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("StoreToCalibration1Enable", System.Type.GetType("System.Boolean"))

        Ds.Tables(TableName).Columns.Add("MapDescriptorName", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("MapVisibility", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("BinaryMinimumValue", System.Type.GetType("System.Int64"))
        Ds.Tables(TableName).Columns.Add("BinaryMaximumValue", System.Type.GetType("System.Int64"))
    End Sub
    ''' <summary>
    ''' Copies the slider binding from the row, substituting ID 7 for 0 and forcing
    ''' StoreToCalibration1Enable off when the map is hidden.
    ''' </summary>
    Private Sub LoadSliderBinding(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.PotSliderID = CShort(Dr("SliderID"))
        If Ctw.PotSliderID = 0 Then Ctw.PotSliderID = 7
        ' CULng throws an OverflowException for a negative Int64, so the stored default must be
        ' zero or more. The same holds for both limits at the end.
        Ctw.CustomDatoDefaultInBinario_positivo = CULng(Dr("DefaultBinaryValue"))
        Ctw.CustomPotSpedDefaultSeDisab = BoolToInt01(CBool(Dr("SendDefaultValueWhenSliderIsDisabled")))
        Ctw.PotSliderOrientation = CShort(Dr("Orientation"))
        Ctw.StoreToCalibration1Enable = CBool(Dr("StoreToCalibration1Enable"))

        Ctw.StoreDescriptorName = CStr(Dr("MapDescriptorName"))

        ' The visibility is read after StoreToCalibration1Enable, so a hidden map overrides
        ' whatever that column held. Swapping the two steps would let a stored True survive.
        Ctw.StoreMapVisibility = CBool(Dr("MapVisibility"))
        If Not Ctw.StoreMapVisibility Then
            Ctw.StoreToCalibration1Enable = False
        End If
        ' The binary limits are stored unscaled, as their property names show.
        Ctw.PotLimMaxCustom_NOT_scaled = CULng(Dr("BinaryMaximumValue"))
        Ctw.PotLimMinCustom_NOT_scaled = CULng(Dr("BinaryMinimumValue"))

    End Sub

    Private Sub AddRowGroupColumn(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("RowGroupByteCount", System.Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' The colors are kept as Int32 values, and the font as a String that LoadValueColors parses
    ''' with GetFontByString.
    ''' </summary>
    Private Sub AddValueColorColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("ValueForeColor", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("ValueBackColor", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("Font", System.Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Each color is converted from Int to a Drawing.Color and back, so Ctw holds the integer that
    ''' GetIntColorFromNET produces rather than the raw stored one.
    ''' </summary>
    Private Sub LoadValueColors(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.CustomValueForecolor = CInt(Dr("ValueForeColor"))
        Dim ValueForeColorNet As Drawing.Color = GetNETColorFromInt(Ctw.CustomValueForecolor)
        Ctw.CustomValueForecolor = GetIntColorFromNET(ValueForeColorNet)
        Ctw.CustomValueBackcolor = CInt(Dr("ValueBackColor"))
        Dim ValueBackColorNet As Drawing.Color = GetNETColorFromInt(Ctw.CustomValueBackcolor)
        Ctw.CustomValueBackcolor = GetIntColorFromNET(ValueBackColorNet)
        ' A new Font is built from the parsed font's family, size, style, unit, charset and
        ' vertical flag, and Ctw.ControlFont holds that new instance.
        Dim TestoFont As Drawing.Font = GetFontByString(Dr("Font"))
        Ctw.ControlFont = New System.Drawing.Font(TestoFont.FontFamily, TestoFont.Size, TestoFont.Style, TestoFont.Unit, TestoFont.GdiCharSet, TestoFont.GdiVerticalFont)
    End Sub

    Private Sub AddTitleColorColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("TitleForeColor", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("TitleBackColor", System.Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' Uses the same Int-to-Color-and-back conversion as LoadValueColors for the title foreground
    ''' and background.
    ''' </summary>
    Private Sub LoadTitleColors(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.CustomTitleForeColor = CInt(Dr("TitleForeColor"))
        Dim TitleForeColorNet As Drawing.Color = GetNETColorFromInt(Ctw.CustomTitleForeColor)
        Ctw.CustomTitleForeColor = GetIntColorFromNET(TitleForeColorNet)
        Ctw.CustomTitleBackColor = CInt(Dr("TitleBackColor"))
        Dim TitleBackColorNet As Drawing.Color = GetNETColorFromInt(Ctw.CustomTitleBackColor)
        Ctw.CustomTitleBackColor = GetIntColorFromNET(TitleBackColorNet)
    End Sub

    ''' <summary>
    ''' The positions are Int32 columns that the loader narrows to Short. The widths are Double
    ''' columns scaled on load.
    ''' </summary>
    Private Sub AddTitleWidthColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("TitlePosition", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("UnitPosition", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("TitleWidth", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("UnitWidth", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("ValueWidth", System.Type.GetType("System.Double"))
    End Sub
    ''' <summary>
    ''' All three widths are multiplied by MdiController.DefaultPageRows, the same factor
    ''' LoadOrderAndPosition applies to LocationX. A TitleWidth of 2.5 gives 2.5 times that factor.
    ''' </summary>
    Private Sub LoadTextWidths(ByVal Dr As DataRow, ByRef Ctw As CtrlWinClass)
        Ctw.CustomTitlePosition = CShort(Dr("TitlePosition"))
        Ctw.CustomAuxiliaryTextPosition = CShort(Dr("UnitPosition"))
        Ctw.LarghezzaTesto1 = CDbl(Dr("TitleWidth")) * MdiController.DefaultPageRows
        Ctw.LarghezzaTesto2 = CDbl(Dr("UnitWidth")) * MdiController.DefaultPageRows
        Ctw.LarghezzaTestoV = CDbl(Dr("ValueWidth")) * MdiController.DefaultPageRows
    End Sub
    ''' <summary>
    ''' Adds the descriptor name, calibration number, category and offset columns to the named
    ''' table. The other Add helpers also throw a NullReferenceException if the DataSet has no table
    ''' of that name.
    ''' </summary>
    Private Sub AddDescriptorColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("Descriptor", System.Type.GetType("System.String"))
        Ds.Tables(TableName).Columns.Add("CalibrationNumber", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("Category", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("OffsetFromCalibrationStartAddress", System.Type.GetType("System.Int32"))
    End Sub

    Private Sub AddTwoDChartColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("TwoDChartType", System.Type.GetType("System.Int32"))
        Ds.Tables(TableName).Columns.Add("TwoDChartSingleCurve", System.Type.GetType("System.Boolean"))
    End Sub

    Private Sub AddThreeDChartColumns(ByVal Ds As DataSet, ByVal TableName As String)
        Ds.Tables(TableName).Columns.Add("ThreeDChartIsVisible", System.Type.GetType("System.Boolean"))
        Ds.Tables(TableName).Columns.Add("ThreeDChartRotation", System.Type.GetType("System.Double"))
        Ds.Tables(TableName).Columns.Add("ThreeDChartElevation", System.Type.GetType("System.Double"))
    End Sub

    ''' <summary>
    ''' Writes bmp as filename plus ".jpeg" only when DebugLevel is 1. An existing file is deleted
    ''' first, and any exception from the delete or the save is passed to SuperDebugPrint instead of
    ''' being thrown.
    ''' </summary>
    Private Sub SalvaImmaginiBitMap(ByVal bmp As Bitmap, ByVal filename As String)
        If DebugLevel = 1 Then
            Try
                If System.IO.File.Exists(filename & ".jpeg") Then System.IO.File.Delete(filename & ".jpeg")
                bmp.Save(filename & ".jpeg", System.Drawing.Imaging.ImageFormat.Jpeg)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub
#End Region

End Module
End Namespace
