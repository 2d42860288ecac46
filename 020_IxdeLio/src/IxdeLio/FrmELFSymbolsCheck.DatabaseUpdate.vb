' Keeps the selected row of the ELF check grid and a set of shared editor values in step, in both
' directions. AggiornaUIDaDatabase reads the current grid row into the CalibrationImporter fields
' (UseSharedAxes, IsExported, VarTypeCode, ActiveDeviceName) and into the form controls, and then
' calls AggiornaDatabase. AggiornaDatabase writes those values back into the row behind
' MyObjectsNavigator.BindingSource, applies per-table rules to the Type column, and recomputes
' min/max through CurrentDevice. RecordConErroreNomeELFCheck moves _currentErrorIndex to a wrapped
' grid index and checks that row's name through NomeErrato, which looks the name up with
' Generico.elfo.Naviga2. Because AggiornaDatabase writes whatever the shared fields hold, those
' fields must first be loaded from the same row, as AggiornaUIDaDatabase does.
#Region "Imports"

Imports GallaNor
Imports ECTDbClassLibrary

Imports Remotable32AgentInterface
Imports AlreTec

#End Region

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

#Region "Variables"


#End Region

#Region "Constants"

#End Region


    ''' <summary>
    ''' Copies the shared editor state into the current record. Every column is guarded by Contains
    ''' because each table has its own set of columns. Most assignments run only when the stored
    ''' value differs from the new one.
    ''' </summary>
    Public Sub AggiornaDatabase()

        ' With no rows the binding source has no current item, so the cast to DataRowView below
        ' would have no row to work on.
        If CurrentTableGrid.Rows.Count > 0 Then
            ' The record comes from the binding source, while the language loop below reads cells
            ' from CurrentTableGrid.CurrentRow, so both are expected to point at the same record.
            Dim campov As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

            'Aggiornamento di UseMaxSize
            If campov.Table.Columns.Contains("UseMaxSize") Then
                ' UseSharedAxes is the value that wins here: the row's UseMaxSize is overwritten
                ' from it, never the other way round.
                If CBool(campov("UseMaxSize")) <> DeviceCalibration.CalibrationImporter.UseSharedAxes Then
                    campov("UseMaxSize") = DeviceCalibration.CalibrationImporter.UseSharedAxes
                End If
            End If

            ' When UseSharedAxes is set, the scrollbar is pushed to its Maximum and the size label
            ' shows RetryCount × Maximum. For example, RetryCount 4 and Maximum 10 give "40". Trim
            ' removes the leading space that Str adds to positive numbers.
            If DeviceCalibration.CalibrationImporter.UseSharedAxes Then
                If ArrayPortionScrollbar.Value <> ArrayPortionScrollbar.Maximum Then
                    ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
                End If
                If SizeLab.Text <> Trim(Str(DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value)) Then
                    SizeLab.Text = Trim(Str(DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value))
                End If
                ' Runs after both the scrollbar value and the label text have been set.
                SistemaAspettoArrayPortionScrollBarESize()
            End If

            ' Everything up to the end of this block runs only when NewName holds a name different
            ' from the stored one.
            If CStr(campov(Brute_Colonna_VAR_name)) <> NewName.Text Then
                ' The old name is tested before it is overwritten just below. A stored name that
                ' starts with "-" has MinGraph and MaxGraph reset to 0.
                If CStr(campov(Brute_Colonna_VAR_name)).StartsWith("-") Then
                    campov("MinGraph") = 0
                    campov("MaxGraph") = 0
                End If
                campov(Brute_Colonna_VAR_name) = NewName.Text

                ' IsArray is refreshed from IsExported only when the name changes.
                If campov.Table.Columns.Contains("IsArray") Then
                    campov("IsArray") = DeviceCalibration.CalibrationImporter.IsExported
                End If

                'modifica sistemata in revisione successiva alla 677:
                Dim l_NomeLingua As String = ""
                ' Joins the current grid texts of VarNameL<n> and DescL<n> for each language index
                ' from 0 to extern_UltimoIndicelingua, plus ASAPName on every pass. The joined
                ' string is only checked for being empty, so the repeated ASAPName text has no
                ' effect.
                For LinguaIndex As Integer = 0 To Generico.SharedVars.extern_UltimoIndicelingua
                    ' The column name is built from the index. For example, index 2 gives
                    ' "VarNameL2", because Trim strips the space that Str puts in front of the
                    ' number.
                    Dim NomeColonnaDesc As String = "VarNameL" + Trim(Str(LinguaIndex))
                    If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                        l_NomeLingua &= CStr(CurrentTableGrid.CurrentRow.Cells(NomeColonnaDesc).Value)
                    End If
                    NomeColonnaDesc = "DescL" + Trim(Str(LinguaIndex))
                    If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                        l_NomeLingua &= CStr(CurrentTableGrid.CurrentRow.Cells(NomeColonnaDesc).Value)
                    End If
                    'Aggiunta campo ASAP2
                    NomeColonnaDesc = "ASAPName"
                    If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                        l_NomeLingua &= CStr(CurrentTableGrid.CurrentRow.Cells(NomeColonnaDesc).Value)
                    End If
                Next
                ' If this flag ends up True, every language and ASAP column is overwritten with
                ' the new name. It is set when all of those texts are empty, or when the user
                ' answers No to message 82.
                Dim l_NonSopprimerePiuAvanti As Boolean = False
                If l_NomeLingua <> "" Then
                    ' ar(-1) declares a zero-length String array, passed as the message's argument
                    ' list.
                    Dim ar(-1) As String
                    If CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 82, ar) = MsgBoxResult.No Then
                        l_NonSopprimerePiuAvanti = True
                    End If
                Else
                    l_NonSopprimerePiuAvanti = True
                End If

                ' Answering Yes keeps the existing per-language descriptions and ASAPName.
                ' Answering No, or having nothing there at all, replaces them with NewName.Text.
                If l_NonSopprimerePiuAvanti Then

                    For LinguaIndex As Integer = 0 To Generico.SharedVars.extern_UltimoIndicelingua
                        Dim NomeColonnaDesc As String = "VarNameL" + Trim(Str(LinguaIndex))
                        If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                            campov(NomeColonnaDesc) = NewName.Text
                        End If
                        NomeColonnaDesc = "DescL" + Trim(Str(LinguaIndex))
                        If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                            campov(NomeColonnaDesc) = NewName.Text
                        End If

                        NomeColonnaDesc = "ASAPName"
                        If campov.Table.Columns.Contains(NomeColonnaDesc) Then
                            campov(NomeColonnaDesc) = NewName.Text
                        End If
                    Next
                End If

            End If


            ' Records whether NByteSingleValue is changed during this call. The table-specific
            ' branches below use it to decide whether min/max must be recomputed.
            Dim SampleSingleValueChangedThisTurn As Boolean = False
            If campov.Table.Columns.Contains(Brute_Colonna_VAR_size) Then
                ' The displayed size is capped at RetryCount × scrollbar value before it is
                ' stored. For example, RetryCount 2 and Value 8 cap it at 16, so "20" becomes
                ' "16". Val yields 0 for text that does not start with a number.
                If Val(SizeLab.Text) > (DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value) Then
                    SizeLab.Text = Trim(Str(DeviceCalibration.CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value))
                End If
                If CInt(campov(Brute_Colonna_VAR_size)) <> Val(SizeLab.Text) Then
                    campov(Brute_Colonna_VAR_size) = Val(SizeLab.Text)
                End If
            End If

            ' NByteSingleValue is kept equal to RetryCount. AndAlso makes sure CInt only reads the
            ' column when it exists.
            If campov.Table.Columns.Contains("NByteSingleValue") AndAlso CInt(campov("NByteSingleValue")) <> DeviceCalibration.CalibrationImporter.RetryCount Then
                campov("NByteSingleValue") = DeviceCalibration.CalibrationImporter.RetryCount
                SampleSingleValueChangedThisTurn = True
            End If

            If campov.Table.Columns.Contains(Brute_Colonna_VAR_address) Then
                ' The address column is filled from ActiveDeviceName, which AggiornaUIDaDatabase
                ' loads from the same column.
                If CStr(campov(Brute_Colonna_VAR_address)) <> DeviceCalibration.CalibrationImporter.ActiveDeviceName Then
                    campov(Brute_Colonna_VAR_address) = DeviceCalibration.CalibrationImporter.ActiveDeviceName
                End If
            End If
            ' Signed is derived from VarTypeCode through IsELFVarSigned rather than kept as an
            ' independent setting.
            If campov.Table.Columns.Contains("Signed") AndAlso CBool(campov("Signed")) <> DeviceContext.ActiveDevice.CurrentDevice.IsELFVarSigned(DeviceCalibration.CalibrationImporter.VarTypeCode) Then
                campov("Signed") = DeviceContext.ActiveDevice.CurrentDevice.IsELFVarSigned(DeviceCalibration.CalibrationImporter.VarTypeCode)
            End If

            If campov.Table.Columns.Contains(Brute_Colonna_VAR_ELFVarType) Then
                If CInt(campov(Brute_Colonna_VAR_ELFVarType)) <> DeviceCalibration.CalibrationImporter.VarTypeCode Then
                    campov(Brute_Colonna_VAR_ELFVarType) = DeviceCalibration.CalibrationImporter.VarTypeCode
                End If
            End If

            ' The branch is chosen by the table name of ELFCheck_Table. "CalibrationTypes" and any
            ' table not listed make no Type changes and go straight to the common recalculation
            ' after this Select.
            Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                Case "Channels"
                    ' Evaluated on the name as it stands after the possible rename above.
                    Dim RecordIsCalibrationVariable As Boolean = IsNotExcluded(CStr(campov(Brute_Colonna_VAR_name)))

                    Dim SampleType As Integer = CInt(campov("Type"))

                    Dim localTypeEditorValue As Integer
                    ' True when the element size is 1 byte but the total size differs from it. For
                    ' example, size 8 with NByteSingleValue 1 keeps a Type of 512, 768, 1024 or
                    ' 1280, and turns any other Type into 1024. Plain And evaluates both sides.
                    If ((CInt(campov(Brute_Colonna_VAR_size)) <> CInt(campov("NByteSingleValue"))) And CInt(campov("NByteSingleValue")) = 1) Then
                        Select Case SampleType
                            Case 512, 768, 1024, 1280
                                localTypeEditorValue = SampleType
                            Case Else
                                localTypeEditorValue = 1024
                        End Select
                        If CInt(campov("Type")) <> localTypeEditorValue Then
                            campov("Type") = localTypeEditorValue
                        End If

                    Else
                        ' Outside the array case, the candidate Type depends only on VarTypeCode:
                        ' code 2 gives 256 and every other code gives 0.
                        Select Case DeviceCalibration.CalibrationImporter.VarTypeCode
                            Case 1 'Elf Var type char
                                localTypeEditorValue = 0
                            Case 2 'Elf Var type byte
                                localTypeEditorValue = 256
                            Case 3 'Elf Var type word
                                localTypeEditorValue = 0
                            Case Else
                                localTypeEditorValue = 0
                        End Select
                    End If

                    ' Type is already written in the array case above. In the other case the
                    ' candidate is applied only when the stored Type is negative, so a Type of 0
                    ' or more is kept.
                    If SampleType < 0 Then
                        If CInt(campov("Type")) <> localTypeEditorValue Then
                            campov("Type") = localTypeEditorValue
                        End If
                    End If

                    ' Passes the device's ElfOriented setting and the exclusion result computed
                    ' above.
                    DeviceContext.ActiveDevice.CurrentDevice.RicalcolaFormatoInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, campov, False, RecordIsCalibrationVariable)
                Case "CalibrationValues"

                    Dim FORCED_TYPE As Integer = 1

                    ' A stored Type of 0 is treated as 1, so a scalar row with Type 0 ends up
                    ' saved with Type 1.
                    Dim SampleType As Integer = CInt(campov("Type")) ' Cercare di rendere vera tipologia type nella tabella

                    If SampleType = 0 Then
                        SampleType = FORCED_TYPE
                    End If

                    Dim localTypeEditorValue As Integer = SampleType

                    ' For an array of 1-byte elements, Types 6 and 50 are kept. Any other Type
                    ' becomes 50 while no row of this table holds 50 yet, and 6 once one does. The
                    ' scan includes the current row, whose Type at this point is neither value.
                    If ((CInt(campov(Brute_Colonna_VAR_size)) <> CInt(campov("NByteSingleValue"))) And CInt(campov("NByteSingleValue")) = 1) Then
                        Select Case SampleType
                            Case 6, 50
                            Case Else

                                Dim isAlreadyPresentInThisTable As Boolean = False

                                For Each tryRow As DataRow In campov.Table.Rows
                                    If CInt(tryRow("Type")) = 50 Then
                                        isAlreadyPresentInThisTable = True
                                        Exit For
                                    End If
                                Next

                                If Not isAlreadyPresentInThisTable Then
                                    localTypeEditorValue = 50
                                Else
                                    localTypeEditorValue = 6
                                End If

                        End Select
                    End If

                    If CInt(campov("Type")) <> localTypeEditorValue Then
                        campov("Type") = localTypeEditorValue
                    End If

                    ' The follow-up depends on the final Type. Types 1 and 10 recompute min/max
                    ' only if NByteSingleValue changed in this call, and 50 and 6 need nothing
                    ' extra here.
                    Select Case CInt(campov("Type"))
                        Case 50, 6


                        Case 1
                            ' se sotto check propagare in S19 xkè potrebbe essere un caso in cui sono passato 
                            ' dalla opzione "undefined" che non applica alcuna trasformazione alla modifica della tipologia  valore grezzo...
                            If SampleSingleValueChangedThisTurn Then
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)
                            End If
                        Case 10
                            If SampleSingleValueChangedThisTurn Then
                                DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)

                            End If
                    End Select

                    Dim l_DontAddIsCampion As Boolean = False
                    ' Refreshes the row's format defaults on every pass through this table,
                    ' whatever Type was chosen.
                    CalibrationData.CalibrationRowHelper.UpdateFormatDefaults(campov, l_DontAddIsCampion, False)
                Case "CalibrationSharedAxes"

                    Dim SampleType As Integer = CInt(campov("Type"))
                    ' For this table a Type of 0 is replaced by the value currently selected in
                    ' TYPES_LIST, rather than by a fixed value.
                    Dim FORCED_TYPE As Integer = CInt(TYPES_LIST.SelectedValue)


                    If SampleType = 0 Then
                        'SET TYPE = == > prevedere se singolo valore 16 bit word e type = asse di PAD_RATIO_PED 
                        'cmq forzare type se diverso da asse e dai cosi:
                        If CInt(campov("Type")) <> FORCED_TYPE Then
                            campov("Type") = FORCED_TYPE
                        End If
                    End If

                    'mettotutto negli assi condivisi
                    If SampleSingleValueChangedThisTurn Then
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)

                    End If

                    ' A monotonicity value of 0 is normalised to 1. Non-zero values are left as
                    ' they are.
                    If CInt(campov("BreakPoint1_Monotonicity")) = 0 Then
                        campov("BreakPoint1_Monotonicity") = 1
                    End If

                    Dim l_DontAddIsCampion As Boolean = False
                    CalibrationData.CalibrationRowHelper.UpdateFormatDefaults(campov, l_DontAddIsCampion, False)

                ' Uses the same Type, min/max and BreakPoint1 rules as CalibrationSharedAxes.
                Case "CalibrationCurves"
                    Dim SampleType As Integer = CInt(campov("Type"))
                    Dim FORCED_TYPE As Integer = CInt(TYPES_LIST.SelectedValue)


                    If SampleType = 0 Then
                        'SET TYPE = == > prevedere se singolo valore 16 bit word e type = asse di PAD_RATIO_PED 
                        'cmq forzare type se diverso da asse e dai cosi:
                        If CInt(campov("Type")) <> FORCED_TYPE Then
                            campov("Type") = FORCED_TYPE
                        End If
                    End If

                    'mettotutto negli assi condivisi
                    If SampleSingleValueChangedThisTurn Then
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)

                    End If

                    If CInt(campov("BreakPoint1_Monotonicity")) = 0 Then
                        campov("BreakPoint1_Monotonicity") = 1
                    End If

                    Dim l_DontAddIsCampion As Boolean = False
                    CalibrationData.CalibrationRowHelper.UpdateFormatDefaults(campov, l_DontAddIsCampion, False)

                ' Same as the curves branch, but with a second breakpoint whose monotonicity is
                ' also normalised from 0 to 1.
                Case "CalibrationMaps"
                    Dim SampleType As Integer = CInt(campov("Type"))
                    Dim FORCED_TYPE As Integer = CInt(TYPES_LIST.SelectedValue)


                    If SampleType = 0 Then
                        'SET TYPE = == > prevedere se singolo valore 16 bit word e type = asse di PAD_RATIO_PED 
                        'cmq forzare type se diverso da asse e dai cosi:
                        If CInt(campov("Type")) <> FORCED_TYPE Then
                            campov("Type") = FORCED_TYPE
                        End If
                    End If

                    'mettotutto negli assi condivisi
                    If SampleSingleValueChangedThisTurn Then
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)

                    End If

                    If CInt(campov("BreakPoint1_Monotonicity")) = 0 Then
                        campov("BreakPoint1_Monotonicity") = 1
                    End If

                    If CInt(campov("BreakPoint2_Monotonicity")) = 0 Then
                        campov("BreakPoint2_Monotonicity") = 1
                    End If

                    Dim l_DontAddIsCampion As Boolean = False
                    CalibrationData.CalibrationRowHelper.UpdateFormatDefaults(campov, l_DontAddIsCampion, False)


                Case "CalibrationCuboids"
                    Dim SampleType As Integer = CInt(campov("Type"))
                    ' Unlike the axis, curve and map branches, the fallback Type comes from the
                    ' device's ELFCheck_TipoDefault, and it is written without first comparing it
                    ' to the stored value.
                    Dim FORCED_TYPE As Integer = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault


                    If SampleType = 0 Then
                        'SET TYPE = == > prevedere se singolo valore 16 bit word e type = asse di PAD_RATIO_PED 
                        'cmq forzare type se diverso da asse e dai cosi:
                        campov("Type") = FORCED_TYPE
                    End If

                    'mettotutto negli assi condivisi
                    If SampleSingleValueChangedThisTurn Then
                        DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(campov)

                    End If

                    If CInt(campov("BreakPoint1_Monotonicity")) = 0 Then
                        campov("BreakPoint1_Monotonicity") = 1
                    End If

                    If CInt(campov("BreakPoint2_Monotonicity")) = 0 Then
                        campov("BreakPoint2_Monotonicity") = 1
                    End If

                    Dim l_DontAddIsCampion As Boolean = False
                    CalibrationData.CalibrationRowHelper.UpdateFormatDefaults(campov, l_DontAddIsCampion, False)

                ' No row-specific adjustments; only the common min/max recalculation below
                ' applies.
                Case "CalibrationTypes"

                Case "CalibrationLimits"
                    Dim SampleType As Integer
                    ' A Type that cannot be converted, such as DBNull, which makes CInt throw, is
                    ' logged and replaced by ELFCheck_TipoDefault.
                    Try
                        SampleType = CInt(campov("Type"))
                    Catch ex As Exception
                        ' è già nullo...
                        SuperDebugPrintError(ex.Message)
                        SampleType = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault

                    End Try

                    ' Only Types 12–20 and 22–30 survive. For example, 21 or 31 is replaced by
                    ' ELFCheck_TipoDefault.
                    Select Case SampleType
                        Case 12 To 20, 22 To 30
                            campov("Type") = SampleType
                        Case Else
                            campov("Type") = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_TipoDefault
                    End Select

            End Select

            'prevedere che se la variabile è champion asse condiviso e il tipo è cambiato a seguito del cambio sopra descritto 
            ' si vada applicare la matrice al nuovo tipo di riferimento durante RicalcolaMinMaxInRiga
            Dim RigaCorrente As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            ' Runs for every table after the Select, so any Type change made above is taken into
            ' account. The row is fetched again from the binding source for these two
            ' recalculations.
            DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(RigaCorrente)

            DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(True, RigaCorrente, RigaCorrente.Table.DataSet, False)

        End If

    End Sub

    ''' <summary>
    ''' Wraps an out-of-range index by one grid length. With 10 rows, 10 becomes 0 and -1 becomes 9.
    ''' Only one wrap is applied, so callers must stay within one length of the valid range. Also
    ''' moves _currentErrorIndex and returns the trimmed stored name through factoryname.
    ''' </summary>
    Public Function RecordConErroreNomeELFCheck(ByVal IndiceDtb As Integer, ByRef factoryname As String) As Boolean

        If IndiceDtb >= CurrentTableGrid.Rows.Count Then
            IndiceDtb -= CurrentTableGrid.Rows.Count
        ElseIf (IndiceDtb < 0) Then
            IndiceDtb += CurrentTableGrid.Rows.Count
        End If

        _currentErrorIndex = IndiceDtb

        ' An empty cell converts to Nothing, and Trim turns that into "", which NomeErrato treats
        ' as an error.
        factoryname = Trim(CType(CurrentTableGrid.Rows(_currentErrorIndex).Cells(Brute_Colonna_VAR_name).Value, String))
        Return NomeErrato(factoryname)
    End Function

    ''' <summary>
    ''' Returns True when the name counts as wrong: it is empty, Naviga2 finds no index, or the
    ''' returned name differs from the input. It returns False only for a found, exactly matching
    ''' name.
    ''' </summary>
    Public Function NomeErrato(ByVal NomeDtb As String) As Boolean

        Dim l_indice As Integer = -1
        Dim nomeCorretto As String = ""

        If NomeDtb <> "" Then

            Dim SomeData As New ECTDbClassLibrary.ElfClass.ELFChildType
            SomeData.NewName = ""
            Dim l_InitialNavigationMode As Boolean = True
            ' The defaults are type 2 with initial mode True. Channels uses 8 and
            ' CalibrationValues uses 4, both with initial mode False.
            Dim l_NaviType As Integer = 2
            Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName

                Case "Channels"
                    l_NaviType = 8
                    l_InitialNavigationMode = False
                Case "CalibrationValues"
                    l_NaviType = 4
                    l_InitialNavigationMode = False
                Case Else
            End Select

            ' The outcome is read back from l_indice and nomeCorretto. Because l_indice starts at
            ' -1, an index left unchanged after the call means the name was not found.
            Generico.elfo.Naviga2(NomeDtb, l_InitialNavigationMode, l_NaviType, l_indice, nomeCorretto, SomeData)


            If l_indice = -1 Then
                Return True
            Else


                If CStr(nomeCorretto) <> NomeDtb Then
                    Return True
                End If


            End If
        Else
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Loads the current grid row into the shared importer fields and the form controls, then
    ''' writes back through AggiornaDatabase. Nothing happens while the grid is disabled or empty.
    ''' With KeepTheSameSearchString set to True, the text already in NewName is kept instead of
    ''' being reloaded from the row.
    ''' </summary>
    Public Sub AggiornaUIDaDatabase(Optional ByVal KeepTheSameSearchString As Boolean = False)
        If CurrentTableGrid.Enabled Then


            If CurrentTableGrid.Rows.Count > 0 Then

                _currentErrorIndex = CurrentTableGrid.CurrentRow.Index

                ' If the current row index is past the end, selection falls back to row 0, at the
                ' first displayed scrolling column.
                If _currentErrorIndex >= CurrentTableGrid.Rows.Count Then
                    _currentErrorIndex = 0
                    CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(0).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)

                End If

                ApplyDimensionsLayout()

                ' Both flags are reset before being read, so a table without IsArray or UseMaxSize
                ' columns leaves them False instead of carrying over the previous row's values.
                DeviceCalibration.CalibrationImporter.IsExported = False
                DeviceCalibration.CalibrationImporter.UseSharedAxes = False
                frmELFSymbolsCheck_UseMaxSize.Visible = False

                If CurrentTableGrid.Columns.Contains("IsArray") Then
                    If CBool(CurrentTableGrid.Rows(_currentErrorIndex).Cells("IsArray").Value) Then
                        DeviceCalibration.CalibrationImporter.IsExported = True
                    End If
                End If

                ' These checks run after IsExported is loaded but before UseSharedAxes is read
                ' from the row. VerificaAbilitazioneArrayPortionScrollBar is therefore called once
                ' before and once after UseSharedAxes is loaded.
                VerificavisibilityUseMaxSize()

                VerificaVisibilityArrayPortionScrollBar()

                VerificaAbilitazioneArrayPortionScrollBar()

                'Update Frist Use Max Size checkbox
                If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
                    DeviceCalibration.CalibrationImporter.UseSharedAxes = CBool(CurrentTableGrid.Rows(_currentErrorIndex).Cells("UseMaxSize").Value)
                End If
                frmELFSymbolsCheck_UseMaxSize.Checked = DeviceCalibration.CalibrationImporter.UseSharedAxes

                VerificaAbilitazioneArrayPortionScrollBar()

                If CurrentTableGrid.Columns.Contains(Brute_Colonna_VAR_ELFVarType) Then
                    ' CByte means a stored value above 255 cannot be loaded. Without this column
                    ' the code falls back to Signed: True gives ELF_TYPE_BYTE, and False or a
                    ' missing column gives ELF_TYPE_CHAR.
                    DeviceCalibration.CalibrationImporter.VarTypeCode = CByte(CurrentTableGrid.Rows(_currentErrorIndex).Cells(Brute_Colonna_VAR_ELFVarType).Value)
                Else
                    If CurrentTableGrid.Columns.Contains("Signed") Then
                        If CBool(CurrentTableGrid.Rows(_currentErrorIndex).Cells("Signed").Value) Then
                            DeviceCalibration.CalibrationImporter.VarTypeCode = ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.ELF_TYPE_BYTE
                        Else
                            DeviceCalibration.CalibrationImporter.VarTypeCode = ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.ELF_TYPE_CHAR

                        End If
                    Else

                        DeviceCalibration.CalibrationImporter.VarTypeCode = ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.ELF_TYPE_CHAR

                    End If
                End If

                DeviceCalibration.CalibrationImporter.ActiveDeviceName = CStr(CurrentTableGrid.Rows(_currentErrorIndex).Cells(Brute_Colonna_VAR_address).Value)


                ' The previous Enabled state is saved and restored, so the text is assigned while
                ' the box is disabled.
                Dim l_Enabled As Boolean = NewName.Enabled
                NewName.Enabled = False
                If Not KeepTheSameSearchString Then
                    NewName.Text = CStr(CurrentTableGrid.Rows(_currentErrorIndex).Cells(Brute_Colonna_VAR_name).Value)
                End If
                NewName.Enabled = l_Enabled

                AggiornaTipoInLista()


                ' Runs before the size block, which reads ListaElfa from _elfVariables or
                ' _bruteSearchPanel.
                AggiornaListaVariabili(NewName.Text, False)

                If CurrentTableGrid.Columns.Contains(Brute_Colonna_VAR_size) Then


                    ' AddendoByArray is the element count, NByte / NByteSingleValue. CInt rounds
                    ' half to even, so 10 / 4 = 2.5 gives 2, and 12 / 4 gives 3. With an element
                    ' size of 0 or less the count stays 0.
                    Dim NByte As Integer = CInt(CurrentTableGrid.Rows(_currentErrorIndex).Cells(Brute_Colonna_VAR_size).Value)

                    Dim NByteSingleValue As Integer

                    Dim AddendoByArray As Integer


                    If CurrentTableGrid.Columns.Contains("NByteSingleValue") Then

                        NByteSingleValue = CInt(CurrentTableGrid.Rows(_currentErrorIndex).Cells("NByteSingleValue").Value)
                        If NByteSingleValue > 0 Then
                            AddendoByArray = CInt(NByte / NByteSingleValue)
                        End If
                        ' When the active list has exactly one match, it overrides the row's
                        ' values. On the "Strutturata" tab its size and arrayelementscount are
                        ' used directly. On the other tab its size is used and the count is
                        ' recomputed by division.
                        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
                            If _elfVariables.ListaElfa.Rows.Count = 1 Then
                                NByteSingleValue = CInt(_elfVariables.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_size).Value)
                                AddendoByArray = CInt(_elfVariables.ListaElfa.Rows(0).Cells("arrayelementscount").Value)
                            End If
                        Else
                            If _bruteSearchPanel.ListaElfa.Rows.Count = 1 Then
                                NByteSingleValue = CInt(_bruteSearchPanel.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_size).Value)
                                If NByteSingleValue > 0 Then
                                    AddendoByArray = CInt(NByte / NByteSingleValue)
                                End If
                            End If
                        End If

                    Else
                        ' Without an NByteSingleValue column the whole size counts as one element,
                        ' so the count is 1. For Channels rows with Type 1024 the element size
                        ' becomes 1, giving NByte elements; for example, 16 bytes gives 16.
                        NByteSingleValue = NByte
                        If NByteSingleValue > 0 Then
                            AddendoByArray = CInt(NByte / NByteSingleValue)
                        End If

                        If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName = "Channels" Then
                            Dim campov As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

                            If CInt(campov("Type")) = 1024 Then
                                NByteSingleValue = 1
                                AddendoByArray = CInt(NByte / NByteSingleValue)
                            End If
                            If ListsTabControl.SelectedTab.Name = "Strutturata" Then
                                If _elfVariables.ListaElfa.Rows.Count = 1 Then
                                    NByteSingleValue = CInt(_elfVariables.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_size).Value)
                                    AddendoByArray = CInt(_elfVariables.ListaElfa.Rows(0).Cells("arrayelementscount").Value)
                                End If
                            Else
                                If _bruteSearchPanel.ListaElfa.Rows.Count = 1 Then
                                    NByteSingleValue = CInt(_bruteSearchPanel.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_size).Value)
                                    If NByteSingleValue > 0 Then
                                        AddendoByArray = CInt(NByte / NByteSingleValue)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The label always shows the row's total size. SistemaSizeArray then gets the
                    ' element size, the total, the count and the index GetCurrentIndex finds for
                    ' the current name.
                    SizeLab.Text = Trim(Str(NByte))

                    SistemaSizeArray(NByteSingleValue, NByte, AddendoByArray, GetCurrentIndex(NewName.Text), (NByte))

                Else

                    ' Tables without a size column hide the label instead of showing a value.
                    SizeLab.Visible = False

                End If

                ' Writing back right after loading applies AggiornaDatabase's per-table Type and
                ' min/max rules each time the view is refreshed.
                AggiornaDatabase()

                ' Called a second time because AggiornaDatabase can rewrite the Type column.
                AggiornaTipoInLista()


                ChiarisciMessaggiSuErrori()

            End If
        End If

    End Sub


End Class
End Namespace
