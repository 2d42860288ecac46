' Saves one display window's layout and its updatable controls as an XML DataSet next to the
' configuration file, with a .WDBX extension, and encrypts the file when asked.
' WriteDataWindowFile first compares the requested encryption and the form's LogEnable with the
' summary read back from the configuration file, and clears the caller's validate flag on any
' difference. It then builds a Version table from the executing assembly and a Main table from the
' window's geometry and form state. Next it creates control tables chosen by the form's
' Sottomodalita_comunicazione: seven display tables for the strip-chart and no-communication
' modes, or three calibration tables for the calibration mode. Each updatable control in the
' window's ControlCache entry becomes one row in the table picked by its type code. The DataSet is
' written with its schema, encrypted in place when requested, and finally the window image is
' handed on with the file path.
Imports VallaLin
Imports MelriZa.DisplayFormStateClass
Imports GallaNor
Imports LandaVik
Imports ECTSCLibrary
Imports System.IO

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

#Region "Display Form SaveToCfg XmlFile Method"

    'All the generation of code into the CFG xml file is contained into the present subroutine
    Private Sub WriteDataWindowFile(ByVal datarig As Integer, ByVal fullfilename As String, ByVal ENCRYPTED As Boolean, ByVal displayform_image As Bitmap, ByRef validate_command_issued_before_saving_file As Boolean)

        ' The key is built only when ENCRYPTED is True. The encryption step at the end runs under
        ' the same flag, so the unencrypted path never reads password.
        Dim password As String                      'Stores the cipher employed for the encryption.

        ' The key text is the first 100 bytes returned by Cooler, decoded as ASCII and passed
        ' through PULISCI_STRINGA with both options False. GetString with a count of 100 throws if
        ' Cooler returns fewer than 100 bytes.
        If ENCRYPTED = True Then
            Dim banco() As Byte
            banco = Cooler()
            password = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(banco, 0, 100), False, False)
        Else
            password = ""
        End If

        'Detects the present state of the encrypted feature and the present state of the log system,
        'reads them from the CFG file.
        'The moment it discovers at least a difference, demands for a log file status update.
        Dim FILE_ENCRIPTED As Boolean
        ' The two flags are filled by GetConfigSummaryInfoFromFile02 from the existing
        ' configuration file. They are compared with the requested state before anything is
        ' written.
        Dim FILE_LOGDISABLED As Boolean
        ' The extra parentheses around fullfilename pass it as an evaluated expression. The callee
        ' therefore cannot replace the caller's variable, even if its parameter is declared ByRef.
        Call GetConfigSummaryInfoFromFile02((fullfilename), FILE_ENCRIPTED, FILE_LOGDISABLED)

        ' Or does not short-circuit, so both comparisons are always evaluated. The validate flag
        ' is only ever cleared here and never set True. A caller's True survives only when the
        ' requested encryption equals the file's flag and LogEnable equals the value read into
        ' FILE_LOGDISABLED.
        If ENCRYPTED <> FILE_ENCRIPTED Or AppState.DisplayState.FormStates(datarig).LogEnable <> FILE_LOGDISABLED Then
            validate_command_issued_before_saving_file = False
        End If

        Dim WDBXfilename As String
        Dim myDataSet As System.Data.DataSet
        Dim myRow As System.Data.DataRow

        Dim campo As DataColumn

        ' ChangeExtension swaps only the last extension, so win.cfg becomes win.WDBX in the same
        ' folder. A name with no extension simply gets .WDBX appended.
        WDBXfilename = System.IO.Path.ChangeExtension(fullfilename, ".WDBX")
        ' The DataSet name becomes the root element of the written XML, so every table below is
        ' nested under DataWindow.
        myDataSet = New DataSet("DataWindow")

        'VERSION INFO

        myDataSet.Tables.Add(New System.Data.DataTable("Version"))
        ' The Version table always holds exactly one row, stamped with the four parts of the
        ' executing assembly's version. It records which build wrote the file.
        myDataSet.Tables("Version").Columns.Add(AggiungiCampo("Major", 4, Nothing))
        myDataSet.Tables("Version").Columns.Add(AggiungiCampo("Minor", 4, Nothing))
        myDataSet.Tables("Version").Columns.Add(AggiungiCampo("Build", 4, Nothing))
        myDataSet.Tables("Version").Columns.Add(AggiungiCampo("Revision", 4, Nothing))
        ' Rows.Add with no arguments appends an empty row. The next four lines fill it through
        ' index 0, so this must run before them.
        myDataSet.Tables("Version").Rows.Add()
        myDataSet.Tables("Version").Rows(0)("Major") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major
        myDataSet.Tables("Version").Rows(0)("Minor") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor
        myDataSet.Tables("Version").Rows(0)("Build") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build
        myDataSet.Tables("Version").Rows(0)("Revision") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision

        'ADD XML TABLE FOR MAIN CONTROLS
        myDataSet.Tables.Add(New System.Data.DataTable("Main"))

        ' Main gets exactly one row describing the window itself. Its column set depends on the
        ' mode checked just below.
        myDataSet.Tables("Main").Columns.Add(New DataColumn("WindowState", Type.GetType("System.Int32")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("Top", Type.GetType("System.Int32")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("Left", Type.GetType("System.Int32")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("Width", Type.GetType("System.Int32")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("Height", Type.GetType("System.Int32")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("Loggable", Type.GetType("System.Boolean")))
        myDataSet.Tables("Main").Columns.Add(New DataColumn("ZoomRatio", Type.GetType("System.Double")))
        ' Strip-chart columns are created only in the strip-chart and no-communication modes. A
        ' calibration window's Main table lacks them entirely, and so does any other mode value.
        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione
            Case Is = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM

                campo = New DataColumn("StripChartVisible", Type.GetType("System.Boolean"))
                ' DefaultValue fills any column left unassigned. In no-communication mode only
                ' StripChartVisible is assigned, so the row keeps DisplayMode 1, SingleTrack True,
                ' SecondsInterval 8 and the dock-mode default. StripChartDisplayMode is not
                ' assigned in any mode, so it always stays 1.
                campo.DefaultValue = False
                myDataSet.Tables("Main").Columns.Add(campo)
                campo = New DataColumn("StripChartDisplayMode", Type.GetType("System.Int32"))
                campo.DefaultValue = 1
                myDataSet.Tables("Main").Columns.Add(campo)
                campo = New DataColumn("StripChartSingleTrack", Type.GetType("System.Boolean"))
                campo.DefaultValue = True
                myDataSet.Tables("Main").Columns.Add(campo)
                campo = New DataColumn("StripChartSecondsInterval", Type.GetType("System.Double"))
                campo.DefaultValue = 8
                myDataSet.Tables("Main").Columns.Add(campo)
                campo = New DataColumn("StripChartLegendDockMode", Type.GetType("System.Int32"))
                campo.DefaultValue = CType(5, Nevron.Chart.PanelDockMode)
                myDataSet.Tables("Main").Columns.Add(campo)

        End Select
        myDataSet.Tables("Main").Columns.Add(New DataColumn("SmoothingLevel", Type.GetType("System.Int32")))

        'create the dataRow And add it to the Data Set
        'Add data to the file

        myRow = myDataSet.Tables("Main").NewRow()

        ' The child geometry is turned into text and then stored in Int32 columns. The DataRow
        ' converts each text back to the column's type when it stores it.
        myRow("Top") = CStr(AppState.DisplayState.DisplayForms(datarig).ChildTop)
        myRow("Left") = CStr(AppState.DisplayState.DisplayForms(datarig).ChildLeft)
        myRow("Width") = CStr(AppState.DisplayState.DisplayForms(datarig).ChildWidth)
        myRow("Height") = CStr(AppState.DisplayState.DisplayForms(datarig).ChildHeight)
        myRow("Loggable") = AppState.DisplayState.FormStates(datarig).LogEnable

        myRow("ZoomRatio") = AppState.DisplayState.FormStates(datarig).BackGroungControls_Ratio

        ' WindowState is always written as vbNormal, whatever state the window is actually in.
        myRow("WindowState") = vbNormal

        ' In calibration mode the Main row holds only geometry, logging, zoom and smoothing. The
        ' strip-chart fields exist only for the two display modes.
        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM 'Tricky and not so tricky implementation of polymorfism
                myRow("StripChartVisible") = AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione
                If AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                    ' SingleTrack is True only when Multiple_Track_Count is exactly 1; a count of
                    ' 3 stores False. These three fields are assigned only in strip-chart mode, so
                    ' no-communication mode keeps their column defaults.
                    myRow("StripChartSingleTrack") = (AppState.DisplayState.FormStates(datarig).Multiple_Track_Count = 1)
                    myRow("StripChartSecondsInterval") = AppState.DisplayState.FormStates(datarig).ChartSecondInterval
                    myRow("StripChartLegendDockMode") = AppState.DisplayState.FormStates(datarig).ChartLegendDockMode
                End If
            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select
        ' SmoothingLevel is written for every mode, and its column is added outside the mode
        ' switch.
        myRow("SmoothingLevel") = AppState.DisplayState.FormStates(datarig).SmoothingLevel

        'Add the row to the Data Set
        myDataSet.Tables("Main").Rows.Add(myRow)

        'OTHER XML TABLES DEPICTING ALL THE POSSIBLE CONTROLS IN A FORM

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            ' Each of the seven Select blocks that follow creates one display table and does
            ' nothing in calibration mode. All seven tables are created even when the window has
            ' no control of that type, so the written schema always carries them.
            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' The Text table gets position, value-color and title columns but no device
                ' columns. This matches the Text branch below, which writes no DeviceName, address
                ' or scaling fields.
                tablename = "Text"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddValueColorColumns(myDataSet, tablename)
                myDataSet.Tables(tablename).Columns.Add("CustomTitle", Type.GetType("System.String"))

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' Value is the widest display table. It carries every column group that the type-2
                ' branch below assigns, including AlignToDB, command, slider and strip-chart
                ' fields.
                tablename = "Value"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddAlignToDbColumn(myDataSet, tablename)
                AddCustomTextColumns(myDataSet, tablename)
                AddCommandColumns(myDataSet, tablename)
                AddStripChartColumns(myDataSet, tablename)
                AddValueColorColumns(myDataSet, tablename)
                AddTitleColorColumns(myDataSet, tablename)
                AddTitleWidthColumns(myDataSet, tablename)
                AddSliderManagementColumns(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' MemoryAddress has the same column groups as Value except AlignToDb. This matches
                ' the type-11 branch below, which never writes AlignToDB.
                tablename = "MemoryAddress"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddCustomTextColumns(myDataSet, tablename)
                AddCommandColumns(myDataSet, tablename)
                AddStripChartColumns(myDataSet, tablename)
                AddValueColorColumns(myDataSet, tablename)
                AddTitleColorColumns(myDataSet, tablename)
                AddTitleWidthColumns(myDataSet, tablename)
                AddSliderManagementColumns(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' MemoryView adds CustomTitle by name and a row-group column. The type-13 branch
                ' below fills RowGroupByteCount in it.
                tablename = "MemoryView"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                myDataSet.Tables(tablename).Columns.Add("CustomTitle", Type.GetType("System.String"))
                AddValueColorColumns(myDataSet, tablename)
                AddTitleColorColumns(myDataSet, tablename)
                AddRowGroupColumn(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' The Led table has threshold columns instead of value and title colors. The
                ' type-4 branch writes thresholds, ControlHeight and LedColorID but no font or
                ' colors.
                tablename = "Led"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddAlignToDbColumn(myDataSet, tablename)
                AddCustomTextColumns(myDataSet, tablename)
                AddLedThresholdColumns(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' Gauge gets ControlHeight by name plus the painter fields. The type-5 branch
                ' below writes ControlHeight, divider, delay, major and, when enabled, the
                ' extended gauge fields.
                tablename = "Gauge"
                myDataSet.Tables.Add(New DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddAlignToDbColumn(myDataSet, tablename)
                AddCustomTextColumns(myDataSet, tablename)
                myDataSet.Tables(tablename).Columns.Add("ControlHeight", Type.GetType("System.Int32"))
                AddGaugePainterDbFields(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM
                Dim tablename As String
                ' Slider carries slider-specific columns plus value and title colors. The type-6
                ' branch writes binary limits, SliderID, orientation and the calibration-store
                ' fields.
                tablename = "Slider"
                myDataSet.Tables.Add(New DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddAlignToDbColumn(myDataSet, tablename)
                AddCustomTextColumns(myDataSet, tablename)
                AddSliderColumns(myDataSet, tablename)
                AddValueColorColumns(myDataSet, tablename)
                AddTitleColorColumns(myDataSet, tablename)

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

        End Select

        ' numerodeidispositivi counts only the controls actually written. It drives the pazienza
        ' value in both the display loop and the calibration loop.
        Dim numerodeidispositivi As Integer = 0

        Select Case AppState.DisplayState.FormStates(datarig).Sottomodalita_comunicazione

            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, DISPLAYFORMMODE.MODALITA_NOCOMM

                ' A window with no ControlCache entry skips the loop, so the file keeps the seven
                ' display tables empty.
                If AppState.DisplayState.ControlCache.ContainsKey(datarig) = True Then

                    For Each myControl As CtrlWinClass In AppState.DisplayState.ControlCache(datarig).Values()

                        ' Controls whose CtrlAggiornabile is False get no row at all and are not
                        ' counted.
                        If myControl.CtrlAggiornabile = True Then
                            numerodeidispositivi += 1

                            ' pazienza.Value is set to the running count after each written
                            ' control. With five updatable controls it ends at 5.
                            App.Devices.MdiController.MdiForm.pazienza.Value = numerodeidispositivi

                            Dim ControlType As Short = myControl.tipo

                            Dim tablename As String = ""
                            ' The type code selects the table: 1 Text, 2 Value, 11 MemoryAddress,
                            ' 4 Led, 5 Gauge, 6 Slider, 13 MemoryView. Any other code leaves
                            ' tablename empty.
                            Select Case ControlType
                                Case 1
                                    tablename = "Text"
                                Case 2
                                    tablename = "Value"
                                Case 11
                                    tablename = "MemoryAddress"
                                Case 4
                                    tablename = "Led"
                                Case 5
                                    tablename = "Gauge"
                                Case 6
                                    tablename = "Slider"
                                Case 13
                                    tablename = "MemoryView"
                            End Select

                            ' With an empty tablename the table lookup finds no table and returns
                            ' Nothing, so NewRow throws. Every updatable control here must
                            ' therefore carry one of the seven listed codes.
                            myRow = myDataSet.Tables(tablename).NewRow()

                            ' Order is written for every control type and comes from
                            ' OrdineScritturaPerLogStoreEChart.
                            myRow("Order") = myControl.OrdineScritturaPerLogStoreEChart

                            ' Unzoomed X is divided by DefaultPageRows and Y by
                            ' DefaultColumnCount, then rounded by CInt, which rounds halves to
                            ' even. For example, 240 / 12 stores 20, while 30 / 12 = 2.5 stores 2.
                            myRow("LocationX") = CInt(myControl.ControlUnzoomedXPosition / App.Devices.MdiController.DefaultPageRows)
                            myRow("LocationY") = CInt(myControl.ControlUnzoomedYPosition / App.Devices.MdiController.DefaultColumnCount)

                            ' CustomTitle is written for every display type, so every display
                            ' table must have that column or the assignment throws. Text and
                            ' MemoryView add it by name.
                            myRow("CustomTitle") = myControl.CustomTitle

                            ' Text (1) and MemoryView (13) skip the alarm ranges. Every other type
                            ' writes the red, yellow and ok range strings.
                            Select Case ControlType
                                Case 1, 13
                                Case Else
                                    Dim rangerosso As String = ""
                                    Dim rangegiallo As String = ""
                                    Dim rangeverde As String = ""
                                    ' GetRangeValuesStrings fills the three local strings through
                                    ' its arguments. They start empty, so whatever it leaves
                                    ' unchanged is written as an empty string.
                                    myControl.GetRangeValuesStrings(rangerosso, rangegiallo, rangeverde)
                                    myRow("RedAlertRanges") = rangerosso
                                    myRow("YellowAlertRanges") = rangegiallo
                                    myRow("OkRanges") = rangeverde

                            End Select

                            Select Case ControlType

                                Case 1
                                    Dim bnamedatabaseform As String = ""
                                    Dim esponente As String = ""
                                    Dim tryESPO As String = ""

                                    myControl.DbMis_set(bnamedatabaseform, esponente, tryESPO)

                                    myRow("ValueForeColor") = myControl.CustomValueForecolor
                                    myRow("ValueBackColor") = myControl.CustomValueBackcolor
                                    ' The font is stored through SerializeFont because the column
                                    ' holds a serialized form of the font rather than the Font
                                    ' object itself.
                                    myRow("Font") = SerializeFont(myControl.ControlFont)

                                    ' A Text row is complete here. It has no device, address or
                                    ' scaling data.
                                    myDataSet.Tables(tablename).Rows.Add(myRow)

                                ' Types 2, 4, 5, 6, 11 and 13 share the device, factory, address
                                ' and sampling fields written before the type-specific part.
                                Case 2, 4, 5, 6, 11, 13

                                    myRow("DeviceName") = myControl.DbMisBasePuro_get()

                                    ' FactoryName is kept only for string-described variables.
                                    ' Every other address type writes an empty name so the column
                                    ' is never left null.
                                    If (myControl.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.StringDescribedVariable) Then
                                        myRow("FactoryName") = myControl.VarAddressAndSize.VarSource.FactoryName
                                    Else
                                        myRow("FactoryName") = ""
                                    End If

                                    myRow("SourceVarType") = myControl.DtbELFVarType

                                    ' The ELVENO ID is always looked up on the first server node,
                                    ' whatever device the control belongs to. At least one server
                                    ' node must exist when a window with variable controls is
                                    ' saved.
                                    myRow("EFIID") = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(myControl.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI

                                    ' Absolute and string-described sources store their full
                                    ' address as "0x" followed by the HEX_From_Dec text.
                                    ' Static-described sources store "*" plus the static table
                                    ' index, so index 7 is written as "*7". Any other source type
                                    ' leaves Address unset.
                                    Select Case myControl.VarAddressAndSize.VarSource.Type
                                        Case LorneNex.AddressType.AbsoluteAddress, LorneNex.AddressType.StringDescribedVariable
                                            myRow("Address") = "0x" & HEX_From_Dec(myControl.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue())
                                        Case LorneNex.AddressType.StaticDescribedVariable
                                            myRow("Address") = "*" & (CStr(myControl.VarAddressAndSize.VarSource.StaticTableIndex)).Trim
                                    End Select

                                    ' Sampling interval and sampling type are written for every
                                    ' variable-bound type, including Led, Gauge and MemoryView.
                                    myRow("MinimumSamplingInterval") = myControl.MinimumSamplingIntervalInSeconds
                                    myRow("SamplingType") = myControl.SamplingType

                                    ' The inner switch writes each type's own columns and adds the
                                    ' row itself. A variable-bound type that matched no case here
                                    ' would build a row without adding it.
                                    Select Case ControlType
                                        Case 2

                                            myRow("ValueForeColor") = myControl.CustomValueForecolor
                                            myRow("ValueBackColor") = myControl.CustomValueBackcolor
                                            myRow("Font") = SerializeFont(myControl.ControlFont)

                                            myRow("TitleForeColor") = myControl.CustomTitleForeColor
                                            myRow("TitleBackColor") = myControl.CustomTitleBackColor
                                            myRow("TitlePosition") = myControl.CustomTitlePosition
                                            myRow("UnitPosition") = myControl.CustomAuxiliaryTextPosition
                                            ' Widths are scaled by DefaultPageRows without
                                            ' rounding, because these columns take a Double. A
                                            ' LarghezzaTesto1 of 90 with 12 page rows stores 7.5.
                                            myRow("TitleWidth") = CDbl(myControl.LarghezzaTesto1 / App.Devices.MdiController.DefaultPageRows)
                                            myRow("UnitWidth") = CDbl(myControl.LarghezzaTesto2 / App.Devices.MdiController.DefaultPageRows)
                                            myRow("ValueWidth") = CDbl(myControl.LarghezzaTestoV / App.Devices.MdiController.DefaultPageRows)
                                            ' Only type 2 writes AlignToDB among the value-like
                                            ' types; the MemoryAddress table has no such column.
                                            myRow("AlignToDB") = myControl.AlignToDB

                                            ' Display controls store CustomSize. The calibration
                                            ' branch stores VariableDesignedSize instead.
                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            myRow("CustomDescription") = myControl.CustomDescription
                                            myRow("CustomUnit") = myControl.CustomAuxiliaryText
                                            ' The three gain and offset pairs of CustomScaling,
                                            ' G1/O1, G2/O2 and G3/O3, go into numerator,
                                            ' denominator and auxiliary columns.
                                            myRow("CustomNumeratorGain") = myControl.CustomScaling.G1
                                            myRow("CustomNumeratorOffset") = myControl.CustomScaling.O1

                                            myRow("CustomDenominatorGain") = myControl.CustomScaling.G2
                                            myRow("CustomDenominatorOffset") = myControl.CustomScaling.O2
                                            myRow("CustomAuxiliaryGain") = myControl.CustomScaling.G3
                                            myRow("CustomAuxiliaryOffset") = myControl.CustomScaling.O3

                                            myRow("CustomDataRepresentationType") = myControl.RepresentationAndControlType

                                            myRow("CustomMaximumValue") = myControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            myRow("CustomMinimumValue") = myControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            ' An empty CustomFormat is written as "#", so the
                                            ' saved format is never empty.
                                            If myControl.CustomFormat <> "" Then
                                                myRow("CustomFormat") = myControl.CustomFormat
                                            Else
                                                myRow("CustomFormat") = "#"
                                            End If
                                            ' Type 2 stores BitIndex as it is. Types 11, 4, 5 and
                                            ' 6 store it as trimmed text from Str.
                                            myRow("BitSequence") = myControl.BitSequence
                                            myRow("BitIndex") = myControl.BitIndex

                                            ' UnitEnable is True only when UMisEn equals exactly
                                            ' 1; a value of 2 stores False.
                                            myRow("UnitEnable") = CBool(myControl.UMisEn = 1)

                                            ' The command columns record enabling, the ON and OFF
                                            ' values, image type, shortcut index, size and hue for
                                            ' the control's command button.
                                            myRow("CommandEnable") = myControl.CommandEnabled
                                            myRow("CommandValueON") = myControl.CommandValue_ON
                                            myRow("CommandValueOFF") = myControl.CommandValue_OFF
                                            myRow("CommandImageType") = myControl.CommandImage_Type
                                            myRow("CommandShortCut") = myControl.CommandShortCutIndex
                                            myRow("CommandSize") = myControl.CommandSize
                                            myRow("CommandHue") = myControl.CommandHue

                                            ' The slider-management columns keep the
                                            ' manual-disabling flag, the maximum percentage change
                                            ' and whether a change applies at once.
                                            myRow("CustomSliderManagement") = myControl.CustomSliderManagement
                                            myRow("SliderEnabled") = myControl.SliderEnabled
                                            myRow("SliderManualDisabling") = myControl.SliderNonAutomaticDisabling
                                            myRow("SliderMaximumPercentageChange") = myControl.SliderMaximumPercentageChange
                                            myRow("SliderChangeImmediatelyApplied") = myControl.SliderChangeInstantlyApplied

                                            ' The strip-chart columns store axis visibility,
                                            ' automatic minimum and maximum, and the trace color
                                            ' for this control.
                                            myRow("StripChartRightAxisIsVisible") = myControl.RightAxisIsVisible
                                            myRow("StripChartLeftAxisIsVisible") = myControl.LeftAxisIsVisible
                                            myRow("StripChartAutomaticMinimum") = myControl.GraphAutomaticMinimum
                                            myRow("StripChartAutomaticMaximum") = myControl.GraphAutomaticMaximum
                                            myRow("StripChartColor") = myControl.GraphColor

                                            myDataSet.Tables(tablename).Rows.Add(myRow)
                                        ' A MemoryAddress row mirrors a Value row, except that
                                        ' AlignToDB is absent and BitIndex goes through
                                        ' Trim(Str()).
                                        Case 11

                                            myRow("ValueForeColor") = myControl.CustomValueForecolor
                                            myRow("ValueBackColor") = myControl.CustomValueBackcolor
                                            myRow("Font") = SerializeFont(myControl.ControlFont)

                                            myRow("TitleForeColor") = myControl.CustomTitleForeColor
                                            myRow("TitleBackColor") = myControl.CustomTitleBackColor
                                            myRow("TitlePosition") = myControl.CustomTitlePosition

                                            myRow("UnitPosition") = myControl.CustomAuxiliaryTextPosition
                                            myRow("TitleWidth") = CDbl(myControl.LarghezzaTesto1 / App.Devices.MdiController.DefaultPageRows)
                                            myRow("UnitWidth") = CDbl(myControl.LarghezzaTesto2 / App.Devices.MdiController.DefaultPageRows)
                                            myRow("ValueWidth") = CDbl(myControl.LarghezzaTestoV / App.Devices.MdiController.DefaultPageRows)

                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            myRow("CustomDescription") = myControl.CustomDescription
                                            myRow("CustomUnit") = myControl.CustomAuxiliaryText
                                            myRow("CustomNumeratorGain") = myControl.CustomScaling.G1
                                            myRow("CustomNumeratorOffset") = myControl.CustomScaling.O1

                                            myRow("CustomDenominatorGain") = myControl.CustomScaling.G2
                                            myRow("CustomDenominatorOffset") = myControl.CustomScaling.O2
                                            myRow("CustomAuxiliaryGain") = myControl.CustomScaling.G3
                                            myRow("CustomAuxiliaryOffset") = myControl.CustomScaling.O3

                                            myRow("CustomDataRepresentationType") = myControl.RepresentationAndControlType

                                            myRow("CustomMaximumValue") = myControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            myRow("CustomMinimumValue") = myControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If myControl.CustomFormat <> "" Then
                                                myRow("CustomFormat") = myControl.CustomFormat
                                            Else
                                                myRow("CustomFormat") = "#"
                                            End If
                                            myRow("BitSequence") = myControl.BitSequence
                                            ' Str puts a leading space before non-negative
                                            ' numbers, so Str(5) gives " 5". Trim reduces it to
                                            ' "5".
                                            myRow("BitIndex") = Trim(Str(myControl.BitIndex))
                                            myRow("UnitEnable") = CBool(myControl.UMisEn = 1)

                                            myRow("CommandEnable") = myControl.CommandEnabled
                                            myRow("CommandValueON") = myControl.CommandValue_ON
                                            myRow("CommandValueOFF") = myControl.CommandValue_OFF
                                            myRow("CommandImageType") = myControl.CommandImage_Type
                                            myRow("CommandShortCut") = myControl.CommandShortCutIndex
                                            myRow("CommandSize") = myControl.CommandSize
                                            myRow("CommandHue") = myControl.CommandHue

                                            myRow("CustomSliderManagement") = myControl.CustomSliderManagement
                                            myRow("SliderEnabled") = myControl.SliderEnabled
                                            myRow("SliderManualDisabling") = myControl.SliderNonAutomaticDisabling
                                            myRow("SliderMaximumPercentageChange") = myControl.SliderMaximumPercentageChange
                                            myRow("SliderChangeImmediatelyApplied") = myControl.SliderChangeInstantlyApplied

                                            myRow("StripChartRightAxisIsVisible") = myControl.RightAxisIsVisible
                                            myRow("StripChartLeftAxisIsVisible") = myControl.LeftAxisIsVisible
                                            myRow("StripChartAutomaticMinimum") = myControl.GraphAutomaticMinimum
                                            myRow("StripChartAutomaticMaximum") = myControl.GraphAutomaticMaximum
                                            myRow("StripChartColor") = myControl.GraphColor

                                            myDataSet.Tables(tablename).Rows.Add(myRow)

                                        ' A Led row has no font or colors. After the shared
                                        ' scaling fields it writes thresholds, ControlHeight and
                                        ' LedColorID.
                                        Case 4

                                            myRow("AlignToDB") = myControl.AlignToDB

                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            myRow("CustomDescription") = myControl.CustomDescription
                                            myRow("CustomUnit") = myControl.CustomAuxiliaryText
                                            myRow("CustomNumeratorGain") = myControl.CustomScaling.G1
                                            myRow("CustomNumeratorOffset") = myControl.CustomScaling.O1

                                            myRow("CustomDenominatorGain") = myControl.CustomScaling.G2
                                            myRow("CustomDenominatorOffset") = myControl.CustomScaling.O2
                                            myRow("CustomAuxiliaryGain") = myControl.CustomScaling.G3
                                            myRow("CustomAuxiliaryOffset") = myControl.CustomScaling.O3

                                            myRow("CustomDataRepresentationType") = myControl.RepresentationAndControlType

                                            myRow("CustomMaximumValue") = myControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            myRow("CustomMinimumValue") = myControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If myControl.CustomFormat <> "" Then
                                                myRow("CustomFormat") = myControl.CustomFormat
                                            Else
                                                myRow("CustomFormat") = "#"
                                            End If
                                            myRow("BitSequence") = myControl.BitSequence
                                            myRow("BitIndex") = Trim(Str(myControl.BitIndex))
                                            myRow("UnitEnable") = CBool(myControl.UMisEn = 1)

                                            ' The minimum and maximum come from LedLimMinIng and
                                            ' LedLimMaxIng. The lower and upper extremes come from
                                            ' LowerBound and UpperBound.
                                            myRow("ThresholdMinimumValue") = myControl.LedLimMinIng
                                            myRow("ThresholdMaximumValue") = myControl.LedLimMaxIng
                                            myRow("ThresholdLowerExtreme") = myControl.LowerBound
                                            myRow("ThresholdUpperExtreme") = myControl.UpperBound
                                            ' Led and Gauge both take ControlHeight from
                                            ' LedOrGaugeOrCustomControlSize.
                                            myRow("ControlHeight") = myControl.LedOrGaugeOrCustomControlSize
                                            myRow("LedColorID") = myControl.LedColorID

                                            myDataSet.Tables(tablename).Rows.Add(myRow)
                                        Case 5

                                            myRow("AlignToDB") = myControl.AlignToDB

                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            myRow("CustomDescription") = myControl.CustomDescription
                                            myRow("CustomUnit") = myControl.CustomAuxiliaryText
                                            myRow("CustomNumeratorGain") = myControl.CustomScaling.G1
                                            myRow("CustomNumeratorOffset") = myControl.CustomScaling.O1

                                            myRow("CustomDenominatorGain") = myControl.CustomScaling.G2
                                            myRow("CustomDenominatorOffset") = myControl.CustomScaling.O2
                                            myRow("CustomAuxiliaryGain") = myControl.CustomScaling.G3
                                            myRow("CustomAuxiliaryOffset") = myControl.CustomScaling.O3

                                            myRow("CustomDataRepresentationType") = myControl.RepresentationAndControlType

                                            myRow("CustomMaximumValue") = myControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            myRow("CustomMinimumValue") = myControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If myControl.CustomFormat <> "" Then
                                                myRow("CustomFormat") = myControl.CustomFormat
                                            Else
                                                myRow("CustomFormat") = "#"
                                            End If
                                            myRow("BitSequence") = myControl.BitSequence
                                            myRow("BitIndex") = Trim(Str(myControl.BitIndex))
                                            myRow("UnitEnable") = CBool(myControl.UMisEn = 1)

                                            myRow("ControlHeight") = myControl.LedOrGaugeOrCustomControlSize
                                            myRow("GaugeDivider") = myControl.GaugeRequestedDivider
                                            myRow("GaugeDelay") = myControl.GaugeDelay
                                            myRow("GaugeMajor") = myControl.GaugeMajor
                                            ' The three extended gauge columns are assigned only
                                            ' when ExtendedGaugeEnabled is True. Otherwise this
                                            ' code leaves them unset in the row.
                                            If ExtendedGaugeEnabled Then
                                                myRow("GaugeAllowUserChange") = myControl.Gauge_AllowUserChange
                                                myRow("GaugeType") = myControl.GaugeType
                                                myRow("GaugeOrientation") = myControl.GaugeOrientation
                                            End If

                                            myDataSet.Tables(tablename).Rows.Add(myRow)
                                        ' A Slider row adds value and title colors, the scaling
                                        ' fields, binary limits, defaults and the
                                        ' calibration-store fields.
                                        Case 6

                                            myRow("ValueForeColor") = myControl.CustomValueForecolor
                                            myRow("ValueBackColor") = myControl.CustomValueBackcolor
                                            myRow("Font") = SerializeFont(myControl.ControlFont)

                                            myRow("TitleForeColor") = myControl.CustomTitleForeColor
                                            myRow("TitleBackColor") = myControl.CustomTitleBackColor

                                            myRow("AlignToDB") = myControl.AlignToDB

                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            myRow("CustomDescription") = myControl.CustomDescription
                                            myRow("CustomUnit") = myControl.CustomAuxiliaryText
                                            myRow("CustomNumeratorGain") = myControl.CustomScaling.G1
                                            myRow("CustomNumeratorOffset") = myControl.CustomScaling.O1

                                            myRow("CustomDenominatorGain") = myControl.CustomScaling.G2
                                            myRow("CustomDenominatorOffset") = myControl.CustomScaling.O2
                                            myRow("CustomAuxiliaryGain") = myControl.CustomScaling.G3
                                            myRow("CustomAuxiliaryOffset") = myControl.CustomScaling.O3

                                            myRow("CustomDataRepresentationType") = myControl.RepresentationAndControlType

                                            myRow("CustomMaximumValue") = myControl.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                                            myRow("CustomMinimumValue") = myControl.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                                            If myControl.CustomFormat <> "" Then
                                                myRow("CustomFormat") = myControl.CustomFormat
                                            Else
                                                myRow("CustomFormat") = "#"
                                            End If
                                            myRow("BitSequence") = myControl.BitSequence
                                            myRow("BitIndex") = Trim(Str(myControl.BitIndex))
                                            myRow("UnitEnable") = CBool(myControl.UMisEn = 1)

                                            ' The binary limits are the unscaled custom limits,
                                            ' unlike CustomMaximumValue and CustomMinimumValue
                                            ' above, which come from the scaled properties.
                                            myRow("BinaryMaximumValue") = myControl.PotLimMaxCustom_NOT_scaled
                                            myRow("BinaryMinimumValue") = myControl.PotLimMinCustom_NOT_scaled
                                            ' SliderID is written as text from PotSliderID.
                                            myRow("SliderID") = CStr((myControl.PotSliderID))
                                            myRow("DefaultBinaryValue") = myControl.CustomDatoDefaultInBinario_positivo
                                            ' SendDefaultValueWhenSliderIsDisabled is True only
                                            ' when CustomPotSpedDefaultSeDisab equals 1.
                                            myRow("SendDefaultValueWhenSliderIsDisabled") = CBool(myControl.CustomPotSpedDefaultSeDisab = 1)
                                            myRow("Orientation") = myControl.PotSliderOrientation
                                            ' When encrypting, the three store fields are cleared
                                            ' on myControl itself before the row reads them. The
                                            ' row therefore always gets False, the cleaned cleared
                                            ' name and False.
                                            If ENCRYPTED = True Then
                                                ' Cut all the references that pertain to the calibration system
                                                ' Forget about the control ability of using memory map pages
                                                myControl.StoreToCalibration1Enable = False
                                                myControl.StoreDescriptorName = ""
                                                myControl.StoreMapVisibility = False
                                            End If

                                            myRow("StoreToCalibration1Enable") = myControl.StoreToCalibration1Enable
                                            ' The descriptor name passes through PULISCI_STRINGA
                                            ' with both options False before it is stored.
                                            myRow("MapDescriptorName") = PULISCI_STRINGA(myControl.StoreDescriptorName, False, False)
                                            myRow("MapVisibility") = myControl.StoreMapVisibility
                                            myDataSet.Tables(tablename).Rows.Add(myRow)
                                        ' A MemoryView row writes colors, font and MemorySize but
                                        ' no scaling or range fields.
                                        Case 13

                                            myRow("ValueForeColor") = myControl.CustomValueForecolor
                                            myRow("ValueBackColor") = myControl.CustomValueBackcolor
                                            myRow("Font") = SerializeFont(myControl.ControlFont)

                                            myRow("TitleForeColor") = myControl.CustomTitleForeColor
                                            myRow("TitleBackColor") = myControl.CustomTitleBackColor

                                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

                                            ' The row-group size is 2 raised to
                                            ' EsponenteBase2NByteMemDumpRiga. An exponent of 3
                                            ' stores 8, and an exponent of 0 stores 1.
                                            myRow("RowGroupByteCount") = 2 ^ (myControl.EsponenteBase2NByteMemDumpRiga)

                                            myDataSet.Tables(tablename).Rows.Add(myRow)

                                        Case 3

                                    End Select

                            End Select


                        End If
                    Next

                End If


            ' Calibration mode creates its three tables here, not in the earlier switches, and
            ' then fills them in its own loop.
            Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                Dim tablename As String
                tablename = "CalibrationValue"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddDescriptorColumns(myDataSet, tablename)


                ' The Curve and Map tables add GridIsVisible and the 2-D chart columns. Map also
                ' adds the 3-D chart columns.
                tablename = "CalibrationCurve"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddDescriptorColumns(myDataSet, tablename)
                myDataSet.Tables(tablename).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                AddTwoDChartColumns(myDataSet, tablename)

                tablename = "CalibrationMap"
                myDataSet.Tables.Add(New System.Data.DataTable(tablename))
                AddPositionColumns(myDataSet, tablename)
                AddDeviceColumns(myDataSet, tablename)
                AddDescriptorColumns(myDataSet, tablename)
                myDataSet.Tables(tablename).Columns.Add("GridIsVisible", Type.GetType("System.Boolean"))
                AddTwoDChartColumns(myDataSet, tablename)
                AddThreeDChartColumns(myDataSet, tablename)

                ' The reset has no effect on the result, since only one branch of this switch
                ' runs. Counting still starts at zero for the pazienza value.
                numerodeidispositivi = 0
                If AppState.DisplayState.ControlCache.ContainsKey(datarig) = True Then

                    For Each myControl As CtrlWinClass In AppState.DisplayState.ControlCache(datarig).Values()

                        If myControl.CtrlAggiornabile = True Then
                            numerodeidispositivi += 1

                            App.Devices.MdiController.MdiForm.pazienza.Value = numerodeidispositivi


                            ' Only the three calibration types choose a table. Any other type
                            ' keeps the previous tablename, which is CalibrationMap for the first
                            ' control, and builds a row that the final switch never adds.
                            Select Case myControl.tipo
                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                                    tablename = "CalibrationValue"
                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA
                                    tablename = "CalibrationCurve"
                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                    tablename = "CalibrationMap"

                            End Select

                            myRow = myDataSet.Tables(tablename).NewRow()

                            myRow("DeviceName") = myControl.DbMisBasePuro_get()

                            If (myControl.VarAddressAndSize.VarSource.Type = LorneNex.AddressType.StringDescribedVariable) Then
                                myRow("FactoryName") = myControl.VarAddressAndSize.VarSource.FactoryName
                            Else
                                myRow("FactoryName") = ""
                            End If

                            myRow("SourceVarType") = myControl.DtbELFVarType

                            ' The lookup key is the control's DbMisBasePuro_get value, the same
                            ' one stored as DeviceName.
                            myRow("EFIID") = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(myControl.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI

                            Select Case myControl.VarAddressAndSize.VarSource.Type
                                Case LorneNex.AddressType.AbsoluteAddress, LorneNex.AddressType.StringDescribedVariable
                                    myRow("Address") = "0x" & HEX_From_Dec(myControl.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue())
                                Case LorneNex.AddressType.StaticDescribedVariable
                                    myRow("Address") = "*" & (CStr(myControl.VarAddressAndSize.VarSource.StaticTableIndex)).Trim
                            End Select


                            ' Calibration rows store VariableDesignedSize, where display rows
                            ' store CustomSize.
                            myRow("MemorySize") = myControl.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown)

                            ' Descriptor, CalibrationNumber and Category come from the form's
                            ' Base, so every calibration row in one window carries the same three
                            ' values.
                            myRow("Descriptor") = AppState.DisplayState.FormStates(datarig).Base.CalibrationDescriptorName

                            ' The stored number is zero-based. A 1-based index of 3 is written as
                            ' 2, and an index of 1 as 0.
                            myRow("CalibrationNumber") = AppState.DisplayState.FormStates(datarig).Base.ProgressiveMemoryMapCalibration1BasedIndex - 1

                            myRow("Category") = AppState.DisplayState.FormStates(datarig).Base.CalibrationCategory

                            ' CalibrationOffset is the variable's offset from the calibration
                            ' start address, as the column name records.
                            myRow("OffsetFromCalibrationStartAddress") = myControl.VarAddressAndSize.VarSource.CalibrationOffset

                            myRow("MinimumSamplingInterval") = myControl.MinimumSamplingIntervalInSeconds
                            myRow("SamplingType") = myControl.SamplingType


                            ' Calibration positions are stored unscaled. The display branch
                            ' divides them by DefaultPageRows and DefaultColumnCount.
                            myRow("LocationX") = myControl.ControlUnzoomedXPosition
                            myRow("LocationY") = myControl.ControlUnzoomedYPosition

                            myRow("Order") = myControl.OrdineScritturaPerLogStoreEChart

                            ' Rows are added only for the three calibration types. Value rows
                            ' carry just the shared fields, while Curve and Map add chart
                            ' settings.
                            Select Case myControl.tipo

                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                                    myDataSet.Tables(tablename).Rows.Add(myRow)

                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA

                                    ' The curve row saves the 2-D chart type, the single-curve
                                    ' flag and grid visibility.
                                    myRow("TwoDChartType") = myControl.TwoDChartType
                                    myRow("TwoDChartSingleCurve") = myControl.TwoDChartSingleCurve
                                    myRow("GridIsVisible") = myControl.GridIsVisible

                                    myDataSet.Tables(tablename).Rows.Add(myRow)

                                ' A map row stores the same 2-D fields as a curve, plus 3-D
                                ' visibility, elevation and rotation.
                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA

                                    myRow("TwoDChartType") = myControl.TwoDChartType
                                    myRow("TwoDChartSingleCurve") = myControl.TwoDChartSingleCurve
                                    myRow("GridIsVisible") = myControl.GridIsVisible
                                    myRow("ThreeDChartIsVisible") = myControl.ThreeDChartIsVisible
                                    myRow("ThreeDChartElevation") = myControl.ThreeDChartElevation
                                    myRow("ThreeDChartRotation") = myControl.ThreeDChartRotation

                                    myDataSet.Tables(tablename).Rows.Add(myRow)


                            End Select

                        End If
                    Next

                End If
        End Select


        'write the filestream to the session level dataSet
        myDataSet.WriteXml(WDBXfilename, XmlWriteMode.WriteSchema)

        ' The XML is first written in plain text with its schema, then read back, encrypted with
        ' the key built at the start, and written over the same file. The file on disk ends up
        ' holding only the cipher text.
        If ENCRYPTED = True Then
            ' ReadAllText and WriteAllText use UTF-8 by default, matching the EncryptUTF8 call in
            ' between.
            Dim contenuto As String = File.ReadAllText(WDBXfilename)
            Dim replaceme As String = StringCipher.EncryptUTF8(contenuto, password)
            File.WriteAllText(WDBXfilename, replaceme)
        End If

        ' The image step runs only for a non-null bitmap, after the XML and any encryption are
        ' already on disk at WDBXfilename.
        If displayform_image Is Nothing = False Then
            SaveDisplayImageToWdbx(displayform_image, WDBXfilename)
        End If

    End Sub

#End Region

End Module
End Namespace
