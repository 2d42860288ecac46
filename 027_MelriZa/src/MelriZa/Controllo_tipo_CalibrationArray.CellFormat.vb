' Helpers for the calibration-array control, which uses a coordinate scheme where row 0 and column
' 0 are breakpoint headers and inner cells are values. Two routines measure how much one step of a
' raw byte or word code changes the scaled value, as a percentage of the value at that code.
' GetAdjacentRange scales the raw codes on either side of a header cell, using a clone of the axis
' scaling held in DisplayState.FormStates(ArrayIndex). UpdateCellFormat recolours a cell and flags
' a grid refresh. GetHeaderText maps the same coordinates onto Grid_New, shifted by one because
' the grid keeps its headers outside its cells.
#Region "Imports"

Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports AppState
Imports Dialogs

#End Region

#Region "Partial Class"
Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

#Region "Fields"
#End Region


    ''' <summary>
    ''' Calcola la sensitivity della selezione
    ''' </summary>
    Private Sub ComputeByteDeviationPercent(ByVal riga As DataRow, ByVal scala As ScaleConverter, ByVal j As Byte, ByRef MisuraS As Double)
        Dim MisuraV1 As Double
        Dim MisuraV2 As Double
        Dim MisuraS1 As Double

        ' Take the step upward from j. At the top code 255 there is no j+1, so the step below (j-1
        ' to j) is used instead.
        If j < 255 Then
            MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(j, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
            MisuraV2 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(j + 1, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        Else
            MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(j - 1, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
            MisuraV2 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(j, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        End If

        ' The step is measured on the formatted values re-read by Val, so it reflects the
        ' displayed precision rather than the raw scaling.
        MisuraS1 = MisuraV2 - MisuraV1
        ' The percentage base is always the value at j itself, even when the step was taken from
        ' j-1.
        MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(j, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        ' A zero base would divide by zero, so the result is forced to 0.
        If MisuraV1 = 0 Then
            MisuraS = 0 'CASE PARTICOLARE
        Else
            ' This is the step as a percent of the base. For example, a value of 50 at j and 51 at
            ' j+1 gives 1 / (50/100) = 2.
            MisuraS = MisuraS1 / (MisuraV1 / 100)
        End If

    End Sub


    ''' <summary>
    ''' Calcola la sensitivity della selezione
    ''' </summary>
    Private Sub ComputeWordDeviationPercent(ByVal riga As DataRow, ByVal scala As ScaleConverter, ByVal k As Integer, ByRef MisuraS As Double)
        Dim MisuraV1 As Double
        Dim MisuraV2 As Double
        Dim MisuraS1 As Double

        ' Same scheme as the byte version, with 65535 as the last word code.
        If k < 65535 Then
            MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(k, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
            MisuraV2 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(k + 1, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        Else
            MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(k - 1, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
            MisuraV2 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(k, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        End If

        MisuraS1 = MisuraV2 - MisuraV1
        MisuraV1 = Val(FORMATTA_VALORE(scala.BintoingDouble_X(k, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed")), CStr(riga.Item("Var_Format"))))
        If MisuraV1 = 0 Then
            MisuraS = 0 'CASE PARTICOLARE
        Else
            MisuraS = MisuraS1 / (MisuraV1 / 100)
        End If

    End Sub

    Private Sub GetAdjacentRange(ByRef min As Double, ByRef max As Double, ByVal row As Integer, ByVal col As Integer)
        ' Only header cells are handled. For an inner value cell, min and max are returned
        ' unchanged.
        If (row > 0 And col > 0) Then Exit Sub
        Dim x As Byte
        Dim xx As ULong
        Dim MINIMO As Integer
        Dim MASSIMO As Integer
        Dim min2 As Integer
        Dim mass2 As Integer
        Dim minx As ULong
        Dim massx As ULong
        Dim v1 As Double
        Dim v2 As Double
        Dim _maxrow As Integer = Me.GetRowCount()
        Dim _maxcol As Integer = Me.GetColumnCount()
        Dim _minrow As Integer = Me.ColumnLimit()
        Dim _mincol As Integer = Me.RowLimit()

        ' Neighbours of a column header are columns col-1 and col+1 in row 0. Neighbours of a row
        ' header are rows row-1 and row+1 in column 0. For example, row=0, col=3 reads cells (0,2)
        ' and (0,4).
        If row = 0 Then
            MINIMO = 0
            MASSIMO = 0
            min2 = col - 1
            mass2 = col + 1
        Else
            MINIMO = row - 1
            MASSIMO = row + 1
            min2 = 0
            mass2 = 0
        End If
        '
        'TROVA IL MASSIMO ED IL MINIMO DEL GRAFICO
        '
        Dim riga As DataRow
        Dim scala As New ScaleConverter
        If row = 0 Then
            ' The scaling is cloned so that the converter used here is a separate instance from
            ' the one stored in the form state.
            scala = CType(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object.Clone, ScaleConverter)
            riga = DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
        ElseIf col = 0 Then 'se km 0 parto da Vk=0 altrimenti parto dal primo bp
            scala = CType(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object.Clone, ScaleConverter)
            riga = DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
        Else
            scala = CType(DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)
            riga = DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow
        End If
        ' A neighbour is read only if it lies inside the grid and not below ColumnLimit for rows
        ' or RowLimit for columns. For (0,0), min2 is -1, so the lower neighbour always falls
        ' back.
        If MINIMO >= 0 And min2 >= 0 And MINIMO <= _maxrow And min2 <= _maxcol And ((col = 0 And MINIMO >= _minrow) Or (row = 0 And min2 >= _mincol)) Then
            ' Only the low 32 bits of the stored raw code are kept.
            minx = CULng(CLng(ArrayContent.Vettore_visualizzato(0, MINIMO, min2)) And &HFFFFFFFFL)
        Else
            ' A missing neighbour is replaced by MAXBYTEWORD for the element's byte length.
            minx = MAXBYTEWORD(CommonHelpers.GetTypeByteLength(riga))
        End If 'fine verifiche minimo corrente
        If MASSIMO >= 0 And mass2 >= 0 And MASSIMO <= _maxrow And mass2 <= _maxcol And ((col = 0 And MASSIMO >= _minrow) Or (row = 0 And mass2 >= _mincol)) Then
            massx = CULng(CLng(ArrayContent.Vettore_visualizzato(0, MASSIMO, mass2)) And &HFFFFFFFFL)
        Else
            massx = MAXBYTEWORD(CommonHelpers.GetTypeByteLength(riga))
        End If 'fine verifiche massimo corrente
        ' One-byte elements pass a Byte to the converter, and wider ones pass a ULong.
        If (CommonHelpers.GetTypeByteLength(riga) = 1) Then
            x = CByte(minx)
            v1 = scala.BintoingDouble_X(x, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed"))
            x = CByte(massx)
            v2 = scala.BintoingDouble_X(x, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed"))
        Else
            xx = minx
            v1 = scala.BintoingDouble_X(xx, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed"))
            xx = massx
            v2 = scala.BintoingDouble_X(xx, CommonHelpers.GetTypeByteLength(riga), riga.Item("Signed"))
        End If
        riga = Nothing
        ' The order is normalised so that min is never greater than max, even when the scaling is
        ' decreasing.
        If v1 < v2 Then
            min = v1
            max = v2
        Else
            min = v2
            max = v1
        End If
    End Sub

    Private Sub UpdateCellFormat(ByVal mycolor As Boolean, ByVal _prevRow As Integer, ByVal _prevcol As Integer, ByRef selected As Boolean)
        Dim row As Integer = _prevRow
        Dim col As Integer = _prevcol
        Dim [error] As Boolean
        ' Any cell in row 0 or column 0 gets the header colour. All other cells get the value
        ' colour.
        If row = 0 Or col = 0 Then
            ApplyCellColor(row, col, LorneNex.COLORE_INTESTAZIONI, [error], selected)
        Else
            ApplyCellColor(row, col, LorneNex.COLORE_VALORI, [error], selected)
        End If
        ' The colour stored in Vettore_colori is reapplied only when colouring was requested and
        ' ApplyCellColor left the cell selected.
        If mycolor Then
            If selected Then SetGridHeaderColor(Grid_New, row, col, ArrayContent.Vettore_colori(0, row, col))
        End If
        ' Setting this flag marks the form so the grid is redrawn with the new colours.
        DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True
    End Sub


    Private Function GetHeaderText(ByVal row As Integer, ByVal col As Integer) As String
        Select Case row
            Case 0
                Select Case col
                    Case 0
                        Return CType(Grid_New.TopLeftHeaderCell.Value, String) 'nessuno
                    Case Else
                        Return Grid_New.Columns(col - 1).HeaderText 'le colonne
                End Select
            Case Else
                Select Case col
                    Case 0
                        Return CType(Grid_New.Rows(row - 1).HeaderCell.Value, String) 'le righe
                    Case Else
                        ' Grid_New is indexed as (column, row), so logical cell (2,3) reads
                        ' Grid_New(2,1).
                        Return CType(Grid_New(col - 1, row - 1).Value, String) 'i valori
                End Select
        End Select
    End Function

End Class
End Namespace
#End Region
