' Fills the virtual-channel detail editor from the selected data row and keeps the save and menu
' controls in step with the device's change state. It also compares and searches text with
' bracketed segments removed, rescales a calibration value through its scaling row, and reloads
' the shared-axis, curve, map and cuboid views. The load routines all follow one order: save grid
' state, hide the view, validate the ELF for one table, select the last record and load it,
' restore grid state, show the view, then rebuild its groups. Shared state is the filling-controls
' flag. ExchangeFillingControlsFlag sets it and returns the old value, which is restored
' afterwards so nested callers keep theirs.
Imports DevComponents.DotNetBar
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports ElfSymbolValidation

Namespace DeviceCalibration
Partial Module CalibrationImporter

    Public Sub ShowVirtualChannelDetails()
        ' These guards leave without touching any control or row unless the channel list is bound,
        ' not already being filled, and holds at least one row.
        If ControlRegistry.EditorFlagVirtualChannelsBound = False Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls = True Then Exit Sub

        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource Is Nothing Then Exit Sub
        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.List.Count = 0 Then Exit Sub

        Dim currentRow As DataRow = GetCurrentVirtualChannelRow()
        If currentRow Is Nothing Then Exit Sub

        ' ExchangeFillingControlsFlag returns the previous value, which is put back at the end, so an outer
        ' caller that already set it keeps its state. The early exits above come before this swap
        ' and need no restore.
        Dim am_changing As Boolean = ExchangeFillingControlsFlag(True)

        ' Item 20 gets False here and True near the end, bracketing every field update below, so
        ' keep the two calls paired.
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(20, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Dim row As DataRow = currentRow
        Dim sca As ScaleConverter

        ' The loop runs through the last language index inclusive and writes "--" into null
        ' columns, so the CStr reads for the selected language cannot meet DBNull when that
        ' language is in range. Str(2) gives " 2" with a leading space; Trim turns it into "2", so
        ' the column name is "DescL2".
        For lingua As Integer = 0 To IxdeLio.Generico.SharedVars.extern_UltimoIndicelingua
            If IsDBNull(row("DescL" & Trim(Str(lingua)))) Then row("DescL" & Trim(Str(lingua))) = "--"
            If IsDBNull(row("VarNameL" & Trim(Str(lingua)))) Then row("VarNameL" & Trim(Str(lingua))) = "--"
        Next

        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(16, Nothing, CStr(currentRow("DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(15, Nothing, CStr(currentRow("VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Only Notes, Open and ASAPName are checked for existence; every other column read here
        ' must exist in the table or the indexer throws.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Columns.Contains("Notes") Then
            If Not IsDBNull(currentRow("Notes")) Then
                ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(70, Nothing, CStr(currentRow("Notes")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                ' Defaults are written back into the row, not only shown, so opening a row with
                ' nulls marks it modified and the dataset's HasChanges can become True.
                currentRow("Notes") = ""
                ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(70, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If

        ' A missing ID is filled once with a new GUID string, and later visits show that same
        ' stored value.
        If IsDBNull(currentRow("ID")) Then currentRow("ID") = Guid.NewGuid().ToString()
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(80, Nothing, CStr(currentRow("ID")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(currentRow("Formula")) Then currentRow("Formula") = ""
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(81, Nothing, CStr(currentRow("Formula")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' "0.###" is a .NET custom numeric format that shows up to three decimals with no trailing
        ' zeros.
        If IsDBNull(currentRow("Format")) Then currentRow("Format") = "0.###"
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(33, Nothing, CStr(currentRow("Format")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(currentRow("Unit")) Then currentRow("Unit") = ""
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(34, Nothing, CStr(currentRow("Unit")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        sca = New ScaleConverter()
        ' GetScalingParameters fills sca from the CalibrationScalings row named by the channel's
        ' VirtualChannel_ScalingID. The four scaling values are then shown with up to 10 decimals
        ' and "." as separator.
        EvneZa.GetScalingParameters(currentRow, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings"), "VirtualChannel_ScalingID", sca)
        ControlRegistry.GetVirtualChannels().CanDatiG1.Text = StringModule.NUM_to_STRINGA_decimali_significativi(sca.G1, 10, ".")
        ControlRegistry.GetVirtualChannels().CanDatiO1.Text = StringModule.NUM_to_STRINGA_decimali_significativi(sca.O1, 10, ".")
        ControlRegistry.GetVirtualChannels().CanDatiG2.Text = StringModule.NUM_to_STRINGA_decimali_significativi(sca.G2, 10, ".")
        ControlRegistry.GetVirtualChannels().CanDatiO2.Text = StringModule.NUM_to_STRINGA_decimali_significativi(sca.O2, 10, ".")

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Columns.Contains("Open") Then
            If IsDBNull(currentRow("Open")) Then currentRow("Open") = False
            ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(61, Nothing, currentRow("Open"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        ' MinGraph and MaxGraph default to 0 so CDbl never receives DBNull.
        If IsDBNull(currentRow("MinGraph")) Then
            currentRow("MinGraph") = 0
        End If
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(22, Nothing, MathModule.PreciseRepresentation(CDbl(currentRow("MinGraph"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(currentRow("MaxGraph")) Then
            currentRow("MaxGraph") = 0
        End If
        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(25, Nothing, MathModule.PreciseRepresentation(CDbl(currentRow("MaxGraph"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Columns.Contains("ASAPName") Then
            If IsDBNull(currentRow("ASAPName")) Then
                currentRow("ASAPName") = ""
            End If
            ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(17, Nothing, StringModule.StringaNonNull(currentRow("ASAPName")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(20, Nothing, Nothing, Nothing, True, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ControlRegistry.GetVirtualChannels().ContenitoreCanali_split.Panel2Collapsed = False

        BindGroupColumns(ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator, ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_Groups)
        ' The unlink button is enabled only while at least one group row is selected after the
        ' group columns are bound.
        ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_Groups.SelectedRows.Count > 0

        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Count > 0 Then
            If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Current IsNot Nothing Then
                ' Row validation runs only when the binding source has a current item, which the
                ' guards above do not fully ensure.
                ValidateSelectedRow("VirtualChannels", ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator, "VirtualChannel_")
            End If
        End If

        ' The previous flag value is restored, not False, so a caller that was already filling
        ' stays in that state.
        ExchangeFillingControlsFlag(am_changing)

    End Sub

    Public Sub RefreshNavigatorState()

        Try
            With ControlRegistry.GetValues()
                ' The values split container is hidden when the navigator list is empty; any
                ' exception here is only logged.
                .ValuesMainSplitContainer.Visible = (ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count > 0)
            End With
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try

    End Sub

    Public Sub UpdateChangeFlagAndRefresh()
        ' The flag is sticky: once True it stays True even if HasChanges later returns False,
        ' because it is ORed with itself. False with HasChanges True gives True.
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Or ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges
        ' The filling flag is held True while save and menu enablement change, then put back to
        ' its previous value.
        Dim Ricerca As Boolean = ExchangeFillingControlsFlag(True)

        DoNothing()


        SetSaveControlsEnabled((ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag))

        UpdateAsap2MenuEnabled()


        ExchangeFillingControlsFlag((Ricerca))

    End Sub
    Public Sub RefreshChangeFlags()
        ' This uses the same combination as UpdateChangeFlagAndRefresh but neither stores it in
        ' the change flag nor swaps the filling flag.
        SetSaveControlsEnabled(ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Or ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges)
        UpdateAsap2MenuEnabled()
    End Sub


    Public Sub SetSaveControlsEnabled(ByVal HasChanges As Boolean)

        ' Each assignment has its own Try, so a failure on the save item does not skip the
        ' validate item. The validate item is enabled whatever HasChanges is.
        If EditorStartup.CurrentDescriptor IsNot Nothing Then
            Try
                EditorStartup.CurrentDescriptor.salvaToolStripMenuItem.Enabled = HasChanges
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try
            Try
                EditorStartup.CurrentDescriptor.validaIstantaneo.Enabled = True
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try


        End If

    End Sub



    ''' <summary>
    ''' The result is InStr's 1-based position after both strings lose their bracketed parts. For
    ''' "A[x]BC" and "B" the strings become "ABC" and "B", giving 2. An empty second string gives 1.
    ''' </summary>
    Public Function FindTextIgnoringBrackets(testo As String, pippo As String) As Integer

        testo = RemoveBracketedParts(testo)
        pippo = RemoveBracketedParts(pippo)
        ' N.B. vale 0 se la stringa non viene trovata
        Return InStr(testo, pippo)

    End Function

    Public Function EqualsIgnoringBrackets(testo As String, pippo As String) As Boolean

        testo = RemoveBracketedParts(testo)
        pippo = RemoveBracketedParts(pippo)
        Return testo = pippo

    End Function


    ''' <summary>
    ''' Each pass removes the first "[" through the next "]" after it. For "ab[cd]ef": "[" is at 3,
    ''' lefttame 4, "]" at 6, righttame 5, so Left 2 "ab" plus Right 2 "ef" gives "abef". The loop
    ''' stops at an unclosed "[" or at "[]" (righttame &lt; lefttame), leaving it and everything
    ''' after it unchanged. For nested "a[b[c]d]e" it gives "ad]e".
    ''' </summary>
    Public Function RemoveBracketedParts(riga As String) As String

        Do While InStr(riga, "[")
            Dim lefttame As Integer = InStr(riga, "[") + 1
            Dim righttame As Integer = InStr(lefttame, riga, "]") - 1
            If righttame >= lefttame Then
                riga = Left(riga, lefttame - 2) & Right(riga, Len(riga) - righttame - 1)
            Else
                Exit Do
            End If
        Loop

        Return riga

    End Function


    Public Sub ApplyScalingToValue(name As String, rowview As DataRowView, ByRef valore As Object)

        Dim notSigned As Boolean
        Dim isFloat As Boolean

        If CStr(rowview.Row(name & "FormulaID")) <> "" Then
            ' la proprieta ha una formula
            ' non possiamo gestirle tutte (eccetto quelle con kf e offset)
            Exit Sub
        End If

        ' la proprieta non ha una formula

        ActiveDevice.CurrentDevice.GetCalibrationVariableSignedAndFloatAttributes(rowview.Row, notSigned, isFloat)

        Dim Sca As ScaleConverter
        ' Only the first scaling row whose ID matches is used. With no match, valore is left as it
        ' was.
        Dim rowsSca() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Select("ID='" & CStr(rowview.Row(name & "ScalingID")) & "'")
        If rowsSca.Length > 0 Then

            Dim X0 As Double = rowsSca(0)("G1")
            Dim Y0 As Double = rowsSca(0)("O1")
            Dim X1 As Double = rowsSca(0)("G2")
            Dim Y1 As Double = rowsSca(0)("O2")

            ' The scaling row's G1, O1, G2 and O2 are passed as X0, Y0, X1 and Y1.
            Sca = New ScaleConverter(X0, Y0, X1, Y1, 1, 0, 1, 0, 0, 0, 0)

            Dim NByteSingleValue As Byte = rowview.Row("NByteSingleValue")

            ' The conversion works on a copy, so the caller's value changes only when
            ' FixValueBasedOnScaling returns True.
            Dim val As Object = valore

            If ZenbeDor.FixValueBasedOnScaling(val, Sca, NByteSingleValue, notSigned, isFloat) Then
                valore = val
            End If

        End If

    End Sub

    Public Sub LoadCalibrationSharedAxes(sgc As SuperGrid.SuperGridControl)

        ' Grid state is saved before the view is hidden and reloaded, and restored before it is
        ' shown again, so the reload does not lose the user's grid layout.
        SaveSuperGridState(sgc)

        ControlRegistry.GetSharedAxesMain().Visible = False

        Dim am_changing As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationSharedAxes", am_changing)

        If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List.Count > 0 Then
            ' After validation the last record is selected and its data loaded; an empty list
            ' skips both steps.
            ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Position = ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List.Count - 1
            ControlRegistry.GetSharedAxesMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If

        RestoreSuperGridState(sgc)

        ControlRegistry.GetSharedAxesMain().Visible = True

        ' Groups are rebuilt after the view is shown again. Unlike the other three loaders, this
        ' one does not call UpdateChangeFlagAndRefresh.
        RefreshArrayGroups(ControlRegistry.GetSharedAxesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))

    End Sub

    Public Sub LoadCalibrationCurves(sgc As SuperGrid.SuperGridControl)

        SaveSuperGridState(sgc)

        ControlRegistry.GetCurvesMain().Visible = False

        Dim am_changing As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationCurves", am_changing)

        If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List.Count > 0 Then
            ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List.Count - 1
            ControlRegistry.GetCurvesMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If

        ' The change flag and save controls are refreshed before grid state is restored, so
        ' changes made during validation enable saving.
        UpdateChangeFlagAndRefresh()
        RestoreSuperGridState(sgc)

        ControlRegistry.GetCurvesMain().Visible = True

        RefreshArrayGroups(ControlRegistry.GetCurvesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))

    End Sub


    Public Sub LoadCalibrationMaps(sgc As SuperGrid.SuperGridControl)

        SaveSuperGridState(sgc)

        ControlRegistry.GetMapsMain().Visible = False

        Dim am_changing As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationMaps", am_changing)

        If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List.Count > 0 Then
            ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List.Count - 1
            ControlRegistry.GetMapsMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If

        UpdateChangeFlagAndRefresh()
        RestoreSuperGridState(sgc)

        ControlRegistry.GetMapsMain().Visible = True

        RefreshArrayGroups(ControlRegistry.GetMapsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))

    End Sub


    Public Sub LoadCalibrationCuboids(sgc As SuperGrid.SuperGridControl)

        SaveSuperGridState(sgc)

        ControlRegistry.GetCuboidsMain().Visible = False

        Dim am_changing As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationCuboids", am_changing)

        If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List.Count > 0 Then
            ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List.Count - 1
            ControlRegistry.GetCuboidsMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If

        UpdateChangeFlagAndRefresh()
        RestoreSuperGridState(sgc)

        ControlRegistry.GetCuboidsMain().Visible = True

        RefreshArrayGroups(ControlRegistry.GetCuboidsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))

    End Sub

    Public Sub GetCurrentRecordType(n As BindingNavigator, ByRef codicetipo As String)

        ' The row is read at the binding source's Position, so the navigator must have a current
        ' record.
        Dim dr As DataRow = DirectCast(n.BindingSource.List(n.BindingSource.Position), DataRowView).Row
        ' The type code is left-padded with zeros to two characters: "3" becomes "03", while "12"
        ' and "123" are left unchanged.
        codicetipo = CStr(dr("Type")).PadLeft(2, "0"c)

    End Sub

End Module
End Namespace
