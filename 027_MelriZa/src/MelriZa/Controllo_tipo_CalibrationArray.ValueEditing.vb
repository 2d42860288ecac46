' Edits the values of a calibration array shown in a grid. EditArrayValues saves the current cell
' and selection, then gathers edit limits, labels and corner values through
' Grid_Key_Filter_Edit_Data_ready. It hands the form state, array content and a 0-based byte table
' to MdiController.CalibrationEditor and runs that editor's key filter. If the edit is accepted,
' it copies the changed bytes back and rebuilds the value table. CreaOggettoInModifica builds a
' separate descriptor object from the form state's data rows: byte layout, increments, and
' breakpoint counts and monotonicity chosen by the element type code.
Imports GallaNor.EvneZa
Imports TalvaLor
Imports GallaNor
Imports AppState
Imports App.Devices
Imports ControlSelection

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl

    ''' <summary>
    ''' Every form-state lookup here uses finestra, which is captured from ArrayIndex up front. The
    ''' method leaves at once when IsAtOrigin is true, before any state is touched.
    ''' </summary>
    Private Sub EditArrayValues()
        Dim finestra As Integer = ArrayIndex
        If IsAtOrigin() Then Return

        ' These locals are ByRef outputs. Grid_Key_Filter_Edit_Data_ready fills them, and they are
        ' then passed unchanged into CalibrationEditor.Grid_key_filter, so both calls must keep
        ' the same argument order.
        Dim BP2_corrente As Integer
        Dim BP1_corrente As Integer
        Dim Ingscal As New ScaleConverter

        Dim MinEdit As Double
        Dim MaxEdit As Double
        Dim VarName As String = ""
        Dim Formato As String = ""
        Dim Unit As String = ""
        Dim selected As New List(Of GridBPsIndexes)

        Dim VALORE_RC1 As Double
        Dim VALORE_RC2 As Double

        Dim VarName_BP1RC1 As String = ""
        Dim VarName_BP1RC2 As String = ""
        Dim Formato_BP1 As String = ""
        Dim Valore_BP1RC() As Double = {}

        Dim VarName_BP2RC1 As String = ""
        Dim VarName_BP2RC2 As String = ""
        Dim Formato_BP2 As String = ""
        Dim Valore_BP2RC() As Double = {}


        ' Saves the cell position and selection into ArrayState before the editor session starts.
        PrimaDiModificaSu_Grid_New()

        ' Passing -1, -1 makes the function read the current grid cell. A False result (read-only,
        ' a cell before the breakpoint indexes, no descriptor, unsupported dimension, or an
        ' all-zero range) skips the editor entirely.
        If Grid_Key_Filter_Edit_Data_ready(finestra, -1, -1, BP2_corrente, BP1_corrente, Ingscal, MinEdit, MaxEdit, VarName, Formato, _
                Unit, selected, VALORE_RC1, VALORE_RC2, VarName_BP1RC1, VarName_BP1RC2, Formato_BP1, _
                Valore_BP1RC, VarName_BP2RC1, VarName_BP2RC2, Formato_BP2, Valore_BP2RC) Then

            ' The flag is raised only for the length of the editor session and is lowered again
            ' whether or not the edit is accepted.
            DisplayState.FormStates(finestra).selchange_proibito = True

            ' appoggio starts with upper bound -1, an empty array, and is handed to
            ' CreaTabella0Based with the table's byte count. The editor later works on this buffer
            ' alongside ArrayContent.
            Dim appoggio(-1) As Byte
            CreaTabella0Based(appoggio, DisplayState.FormStates(ArrayIndex).Base.num_bytes_tabella)
            ' Starts empty; RecuperaDatiModificati fills it with the list of changed bytes.
            Dim Modifiche(-1) As ModifiedByteInfo

            ' A local copy of DataModified goes to the editor ByRef, and the control's flag is
            ' written back only when the edit is accepted.
            Dim modificato As Boolean = DataModified


            ' Connection and XML store come from server node 0. Byte order comes from the LSBMSB
            ' entry of the form's device in DevIDVAR. The grid bounds come from FirstOffset,
            ' EndIndex, ColumnLimit, RowLimit and the descriptor's breakpoint counts.
            MdiController.CalibrationEditor.InizializzaDati(0, _
                            DisplayState.FormStates(finestra).Base, _
                            Modifiche, _
                            MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, Me, _
                            Descriptor, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, _
                            DisplayState.LanguageIndex, _
                            ArrayContent, appoggio, _
                            modificato, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayState.FormStates(finestra).Base.Devicename).LSBMSB, _
                             FirstOffset, EndIndex, _
                             ColumnLimit(), RowLimit(), Descriptor.Bp2Count, _
                            Descriptor.Bp1Count, IsReadOnly, DisplayState.SelectedCount, DisplayState.FormStates(ArrayIndex).CalibrazionePassaggio)


            ' Along with the gathered values, this call gets the toolstrip correction controls and
            ' the direct-input box. Only a True result leads to copying data back.
            If MdiController.CalibrationEditor.Grid_key_filter(MdiController.ActiveChildForm, _allowEditing, 3, _
                      BP2_corrente, BP1_corrente, _
                       Ingscal, MinEdit, MaxEdit, VarName, Formato, Unit, selected, _
                       VALORE_RC1, VALORE_RC2, VarName_BP1RC1, VarName_BP1RC2, Formato_BP1, _
                       Valore_BP1RC, VarName_BP2RC1, VarName_BP2RC2, Formato_BP2, Valore_BP2RC, _
                       correzione_assoluta_valore, correzione_percentuale_valore, _
                       Valore_input_diretto) Then

                ' The order matters: ArrayContent and appoggio are refreshed first,
                ' RiCreaTabellaValori rebuilds the table from appoggio, and only then are
                ' DataModified and the post-edit hook updated.
                MdiController.CalibrationEditor.RecuperaDatiModificati(ArrayContent, appoggio, modificato, Modifiche)
                RiCreaTabellaValori(appoggio)
                DataModified = modificato
                DopoModificaSu_Grid_New()
            End If

            DisplayState.FormStates(finestra).selchange_proibito = False

        End If

        ' Runs whether or not an edit happened, returning focus to the percentage box when it is
        ' shown.
        If correzione_percentuale_valore.Visible Then SelectionHelper.SafeSelectToolStripTextBox(correzione_percentuale_valore)

    End Sub

    ''' <summary>
    ''' Stores the current cell and the selected breakpoints in ArrayState; EditArrayValues calls it
    ''' before opening the editor.
    ''' </summary>
    Public Sub PrimaDiModificaSu_Grid_New()
        GetCurrentCellPosition(Me.ArrayState.Currow, Me.ArrayState.CurCol)
        GetSelectedBreakpoints(Me.ArrayState.Selezionati)

    End Sub

    ''' <summary>
    ''' Fills the ByRef outputs used by the calibration editor. BP2x &gt; -1 means the caller
    ''' supplies the cell; otherwise the current grid cell is used. Side effect: it copies the
    ''' increment controls into Descriptor before checking the dimension, so Descriptor is updated
    ''' even when the later checks return False.
    ''' </summary>
    Public Function Grid_Key_Filter_Edit_Data_ready(ByVal finestra As Integer, ByVal BP2x As Integer, ByVal BP1x As Integer, _
ByRef BP2_corrente As Integer, ByRef BP1_corrente As Integer, _
ByRef scaling As ScaleConverter, ByRef MinEdit As Double, ByRef MaxEdit As Double, _
ByRef VarName As String, ByRef Formato As String, ByRef Unit As String, _
ByRef Selezionati As List(Of GridBPsIndexes), _
ByRef VALORE_RC1 As Double, ByRef _
VALORE_RC2 As Double, _
ByRef VarName_BP1RC1 As String, _
ByRef VarName_BP1RC2 As String, _
ByRef Formato_BP1 As String, _
ByRef Valore_BP1RC() As Double, _
ByRef VarName_BP2RC1 As String, _
ByRef VarName_BP2RC2 As String, _
ByRef Formato_BP2 As String, _
ByRef Valore_BP2RC() As Double _
           ) As Boolean
        ' These receive the engineering and raw limits computed by MinMaxIngCalcolato; they are
        ' used only for the all-zero test.
        Dim max_as_double, min_as_double As Double

        Dim MaxUint_x, MinUInt_x As UInt64

        If DisplayState.FormStates(finestra).Base.ReadOnlyFlag Then
            Return False
        End If

        ' BP1x is read only when BP2x is set, so a call with (-1, -1) always falls back to
        ' GetCurrentCellPosition.
        If BP2x > -1 Then
            BP2_corrente = BP2x
            BP1_corrente = BP1x
        Else
            GetCurrentCellPosition(BP2_corrente, BP1_corrente)
        End If

        If BP2_corrente = 0 And BP1_corrente = 0 Then
        End If

        ' Positions before _breakPointRowIndex or _breakPointColumnIndex are rejected, so editing
        ' starts only at or beyond those grid indexes.
        If BP2_corrente < _breakPointRowIndex Then Return False
        If BP1_corrente < _breakPointColumnIndex Then Return False

        If Descriptor Is Nothing Then
            Return False
        End If

        Descriptor.PercentChange = PercCheckBox.Checked
        Descriptor.IncrementoIngShift = AbsShiftIncDI.Value
        Descriptor.IncrementoIngBase = AbsIncDI.Value
        Descriptor.IncrementoPercBase = PercDI.Value
        Descriptor.IncrementoPercShift = PercShiftDI.Value

        With Descriptor
            ' Only tipondim 1 or 2 continues. CreaOggettoInModifica sets these values for its
            ' listed type codes but does not set tipondim for codes 6, 66, 69, 70 and 71.
            Select Case .tipondim
                Case 1, 2
                Case Else
                    Return False
            End Select


            ' Hands the caller a Clone of the form state's scaling object rather than the object
            ' itself.
            scaling = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementScalingVObject.Clone


            MinEdit = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_MinEdit")
            MaxEdit = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_MaxEdit")
            ' The name column depends on the language, e.g. LanguageIndex 2 reads column
            ' "VarNameL2".
            VarName = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("VarNameL" & CStr(DisplayState.LanguageIndex).Trim)
            Formato = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_Format")
            Unit = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_Unit")

            MinMaxIngCalcolato(scaling, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, min_as_double, max_as_double, MinUInt_x, MaxUInt_x)

            ' When all four limits come back zero, the element is treated as having no usable
            ' range and no edit starts.
            If min_as_double = 0 And max_as_double = 0 And MinUInt_x = 0 And MaxUInt_x = 0 Then
                Return False
            End If

            GetSelectedBreakpoints(Selezionati)


            Dim inversione As Boolean = False

            ' RiordinaSelezione may reorder Selezionati and reports through inversione whether it
            ' did; the first and last items then serve as the RC1 and RC2 corners.
            MdiController.CalibrationEditor.RiordinaSelezione(Selezionati, inversione)

            ' With an empty selection the function still returns True, leaving the RC values and
            ' breakpoint arrays at their incoming values.
            If Selezionati.Count > 0 Then
                Dim iBpr1rc1 As Integer
                Dim iBpr2rc1 As Integer

                Dim iBpr1rc2 As Integer
                Dim iBpr2rc2 As Integer

                ' The selection indexes are base 1 and index Vettore_visualizzato directly, with
                ' plane 0 as the first dimension.
                iBpr2rc1 = Selezionati.Item(0).Bp2Index_Base1
                iBpr1rc1 = Selezionati.Item(0).Bp1Index_Base1

                iBpr2rc2 = Selezionati.Item(Selezionati.Count - 1).Bp2Index_Base1
                iBpr1rc2 = Selezionati.Item(Selezionati.Count - 1).Bp1Index_Base1

                Dim VALORE8 As Byte
                Dim VALORE64 As UInt64
                Dim My_Ingscale As New ScaleConverter

                My_Ingscale = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementScalingVObject.Clone

                ' One-byte elements are read through a Byte, all wider ones through a UInt64.
                ' BintoingDouble_X then converts the raw value using the element size and
                ' signedness.
                If .BytesSingolaVar = 1 Then
                    VALORE8 = ArrayContent.Vettore_visualizzato(0, iBpr2rc1, iBpr1rc1)
                    VALORE_RC1 = My_Ingscale.BintoingDouble_X(VALORE8, .BytesSingolaVar, .Signed)
                Else
                    VALORE64 = ArrayContent.Vettore_visualizzato(0, iBpr2rc1, iBpr1rc1)
                    VALORE_RC1 = My_Ingscale.BintoingDouble_X(VALORE64, .BytesSingolaVar, .Signed)
                End If

                If .BytesSingolaVar = 1 Then
                    VALORE8 = ArrayContent.Vettore_visualizzato(0, iBpr2rc2, iBpr1rc2)
                    VALORE_RC2 = My_Ingscale.BintoingDouble_X(VALORE8, .BytesSingolaVar, .Signed)
                Else
                    VALORE64 = ArrayContent.Vettore_visualizzato(0, iBpr2rc2, iBpr1rc2)
                    VALORE_RC2 = My_Ingscale.BintoingDouble_X(VALORE64, .BytesSingolaVar, .Signed)
                End If

                ' Breakpoint labels, formats and header values are collected only when
                ' RiordinaSelezione reported an inversion.
                If inversione Then
                    Dim Ibp1 As Integer = 0

                    If .tipondim = 1 Then

                        ' Nome label, tipo, descrizione, X della BP1

                        Formato_BP1 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Format")

                        ' In the 1-D case both corner labels come from the same Bp1 "Label"
                        ' column, so they are always equal.
                        VarName_BP1RC1 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Label")
                        VarName_BP1RC2 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Label")

                        ' The upper bound is the index distance, so one slot exists per
                        ' breakpoint. For example, columns 2 to 5 give ReDim(3), which is four
                        ' slots indexed 0 to 3.
                        ReDim Valore_BP1RC(Math.Abs(iBpr1rc2 - iBpr1rc1))

                        Dim iBpr1 As Integer

                        For iBpr1 = iBpr1rc1 To iBpr1rc2
                            ' Base-1 breakpoint index N maps to grid column N - 1. Val reads the
                            ' leading number of the header text, e.g. "12.5 rpm" gives 12.5.
                            Valore_BP1RC(iBpr1 - iBpr1rc1) = Val(Me.Grid_New.Columns(iBpr1 - 1).HeaderCell.Value)
                        Next


                    ' In the 2-D case the BP1 outputs are filled from the Bp2 data row and from
                    ' column headers. The BP2 outputs below are filled from the Bp1 data row and
                    ' from row headers.
                    ElseIf .tipondim = 2 Then
                        ' Nome label, tipo, descrizione, X della BP2
                        Formato_BP1 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2Prefix & "Format")

                        VarName_BP1RC1 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2Prefix & "Label")
                        VarName_BP1RC2 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2Prefix & "Label")

                        ReDim Valore_BP1RC(Math.Abs(iBpr1rc2 - iBpr1rc1))

                        Dim iBpr1 As Integer

                        For iBpr1 = iBpr1rc1 To iBpr1rc2
                            Valore_BP1RC(iBpr1 - iBpr1rc1) = Val(Me.Grid_New.Columns(iBpr1 - 1).HeaderCell.Value)
                        Next

                        ' nome label, tipo, descrizione, Y della BP1

                        Formato_BP2 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Format")

                        VarName_BP2RC1 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Label")
                        VarName_BP2RC2 = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1Prefix & "Label")

                        ReDim Valore_BP2RC(Math.Abs(iBpr2rc2 - iBpr2rc1))

                        Dim iBpr2 As Integer

                        For iBpr2 = iBpr2rc1 To iBpr2rc2
                            ' Row headers use the same base-1 to grid-index shift as the column
                            ' headers above.
                            Valore_BP2RC(iBpr2 - iBpr2rc1) = Val(Me.Grid_New.Rows(iBpr2 - 1).HeaderCell.Value)
                        Next
                    End If
                End If
            End If

            Return True

        End With

    End Function

    ''' <summary>
    ''' Builds a fresh descriptor from the form state's data rows. The type code decides the
    ''' dimension and where breakpoint counts and monotonicity come from.
    ''' </summary>
    Public Function CreaOggettoInModifica() As OggettoDescrittoreClass
        Dim MioObj As New OggettoDescrittoreClass

        MioObj.AsseCondiviso = False

        With MioObj

            .tipo = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Type")

            .byte_inizio.QByte = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("OffsetByte")
            .lunghezza_in_bytes.QByte = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("NByte")
            .BytesSingolaVar = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("NByteSingleValue")
            .Signed = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Signed")

            ' Increment settings are copied only when the increment row exists and its ID is
            ' non-empty. IncrementiDefiniti marks that they were set.
            If DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow IsNot Nothing Then
                Dim ID As String = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("ID")

                If ID <> "" Then
                    ' A Type value of 1 selects percentage changes; any other value selects
                    ' algebraic ones.
                    .db_PercentChange = CInt(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("Type")) = 1

                    .db_IncrementoIngBase = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("AlgebraicSmallIncrement")
                    .db_IncrementoIngShift = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("AlgebraicLargeIncrement")

                    .db_IncrementoPercBase = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("PercentageSmallIncrement")
                    .db_IncrementoPercShift = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementIncrementVDataRow("PercentageLargeIncrement")

                    .IncrementiDefiniti = True
                End If
            End If

            ' Base edit parameters are derived from the scaling object together with the row's
            ' min, max and format.
            .CalcolaParametriBasePerModifiche(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementScalingVObject, DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_MinEdit"), DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_MaxEdit"), DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_Format"))


            'Variable Descriptor
            .DescrizioneOggetto(DisplayState.LanguageIndex + 1) = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("DescL" & CStr(DisplayState.LanguageIndex).Trim)
            ' Both language arrays use slot LanguageIndex + 1, while the column suffix uses
            ' LanguageIndex, e.g. index 0 reads "VarNameL0" into slot 1.
            .DisplayIdentifierOggetto(DisplayState.LanguageIndex + 1) = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("VarNameL" & CStr(DisplayState.LanguageIndex).Trim)

            If CStr(DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_ReferenceChannel")) <> "" Then
                .Var_ReferenceChannelStatTabOFactoryName = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("Var_ReferenceChannel")
            Else
                .Var_ReferenceChannelStatTabOFactoryName = ""
            End If

            ' One-dimensional codes fix Bp2Count at 1 and Bp2Monotonicity at 0. Codes 62, 64 and
            ' 67 take the count from the Bp1 row but the monotonicity from the values row. Codes
            ' 63, 65 and 68 read both axes from their own rows through "BreakPoint1_" columns.
            Select Case .tipo
                Case 2, 4, 7, 72, 74

                    .tipondim = 1
                    .Bp1Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_Count")
                    .Bp1Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_Monotonicity")
                    .Bp2Count = 1
                    .Bp2Monotonicity = 0


                Case 62, 64, 67
                    .tipondim = 1
                    .Bp1Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_Count")
                    .Bp1Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_Monotonicity")
                    .Bp2Count = 1
                    .Bp2Monotonicity = 0

                Case 3, 5, 8, 73, 75
                    .tipondim = 2
                    .Bp1Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_Count")
                    .Bp2Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint2_Count")
                    .Bp1Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_Monotonicity")
                    .Bp2Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("BreakPoint2_Monotonicity")

                Case 63, 65, 68
                    .tipondim = 2
                    .Bp1Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_Count")
                    .Bp2Count = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2DataRow("BreakPoint1_Count")
                    .Bp1Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_Monotonicity")
                    .Bp2Monotonicity = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementBp2DataRow("BreakPoint1_Monotonicity")

                ' These codes set no dimension or breakpoint fields, so those keep the values the
                ' new object starts with.
                Case 6, 66, 69, 70, 71

            End Select

            .Equispaziato = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow("EquiSpaced")
            ' ThreeD_type is true just when the values table has a "BreakPoint3_Label" column,
            ' whatever its content.
            .ThreeD_type = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint3_Label")
            ' The range-correction mode is copied only for equispaced, non-virtual breakpoints,
            ' and a copied 0 is replaced by 3.
            If .Equispaziato AndAlso Not DisplayState.FormStates(Me.ArrayIndex).VirtualBP Then
                .RangeCorrectionModeForEquiSpacedBP = DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementScaling1Object.RangeCorrectionModeForEquiSpacedBP
                If .RangeCorrectionModeForEquiSpacedBP = 0 Then
                    .RangeCorrectionModeForEquiSpacedBP = 3
                End If
            End If


        End With

        Return MioObj

    End Function

End Class

End Namespace
