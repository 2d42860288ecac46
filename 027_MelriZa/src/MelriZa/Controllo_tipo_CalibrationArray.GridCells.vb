' Manages the calibration grid of a two-axis array. Displayed and default raw values sit in
' ArrayContent arrays indexed (0, row, column), where row 0 and column 0 hold the breakpoint
' headers. Cells are coloured by comparing displayed values with default values, and only cells
' whose colour changed are repainted on Grid_New. Raw values become physical values through a
' scaling object and a DataRow chosen by cell position. Grid selection converts between 1-based
' array coordinates and 0-based grid coordinates, and toolbar and menu clicks are wrapped in
' highlight handling around their command handlers.
Imports DevComponents.DotNetBar
Imports VallaLin
Imports TalvaLor
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl
#Region " DICHIARAZIONI VARIABILI PRIVATE "

#End Region
#Region " GESTIONE GRID    "

#Region " GESTIONE CAMPI   "

    ''' <summary>
    ''' Does the colour work only when Modified is set. CalibrationChanged is cleared first and is
    ''' set again only if some cell takes on a new plus or minus colour, so it reports changes found
    ''' in this pass alone.
    ''' </summary>
    Private Sub RefreshGridColors(ByRef Modified As Boolean, ByRef CalibrationChanged As Boolean)

        Dim i As Integer
        Dim j As Integer

        CalibrationChanged = False
        If Modified Then

            Dim NumRighe As Integer
            Dim NumColonne As Integer
            Dim Grid(,) As Boolean
            NumRighe = GetRowCount()
            NumColonne = GetColumnCount()

            ' Both bounds are inclusive, so index 0 of each dimension is the header row or header
            ' column, and the grid of flags matches the colour array cell for cell.
            ReDim Grid(0 To NumRighe, 0 To NumColonne)

            ' GRIGLIA PRINCIPALE
            For i = 0 To NumRighe
                For j = 0 To NumColonne

                    Grid(i, j) = False
                    ' The corner cell (0,0) belongs to neither axis and is never coloured or
                    ' flagged.
                    If Not (i = 0 And j = 0) Then
                        If (i = 0 Or j = 0) Then
                            ' SE PRIMA LINEA COLORE INTESTAZ
                            ApplyCellColor(i, j, LorneNex.COLORE_INTESTAZIONI, Grid(i, j), CalibrationChanged)
                        Else
                            ' ApplyCellColor uses this base colour only when the cell equals its
                            ' default; otherwise it picks a plus or minus colour, so the base
                            ' colour is not guaranteed.
                            ApplyCellColor(i, j, LorneNex.COLORE_VALORI, Grid(i, j), CalibrationChanged)
                        End If
                    End If
                Next
            Next
            '
            If NumRighe = 1 Then
                ' La prima colonna è sempre presente
                ArrayContent.Vettore_colori(0, 1, 0) = LorneNex.COLORE_INTESTAZIONI
                ' This overwrites whatever colour ApplyCellColor chose for cell (1,0), even a plus
                ' or minus colour. The flag makes sure the second loop repaints that cell.
                Grid(1, 0) = True
            End If


            ' The second pass pushes colours to the grid only for flagged cells, so unchanged
            ' cells are not repainted.
            For i = 0 To NumRighe
                For j = 0 To NumColonne
                    ' le celle
                    If j > 0 Or i > 0 Then
                        If Grid(i, j) Then
                            SetGridHeaderColor(Grid_New, i, j, ArrayContent.Vettore_colori(0, i, j))
                        End If

                    End If
                Next
            Next

        End If

        ' The refresh request is raised even when Modified is False, so callers always get a
        ' forced grid refresh.
        AppState.DisplayState.FormStates(ArrayIndex).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Returns _breakPointColumnIndex after clamping it to at least 1. The clamp is written back to
    ''' the field, so a stored 0 or -3 becomes 1 for good.
    ''' </summary>
    Private Function RowLimit() As Integer

        If _breakPointColumnIndex < 1 Then
            _breakPointColumnIndex = 1
        End If
        RowLimit = _breakPointColumnIndex

    End Function

    ''' <summary>
    ''' Like RowLimit, but for _breakPointRowIndex: values below 1 are raised to 1 in the field
    ''' itself before being returned.
    ''' </summary>
    Private Function ColumnLimit() As Integer
        If _breakPointRowIndex < 1 Then
            _breakPointRowIndex = 1
        End If
        ColumnLimit = _breakPointRowIndex
    End Function

    ''' <summary>
    ''' Gives both the displayed and the default physical value of a cell, plus the raw values
    ''' behind them. Row 0 uses the first scaling and breakpoint row, column 0 the second, and any
    ''' other cell the value scaling; (0,0) falls into the row-0 branch.
    ''' </summary>
    Private Sub GetCellBounds(Index_Linea As Integer, Index_Colonna As Integer, ByRef retValue_V_Righe_Dinamico As Double, ByRef retValue_V_Righe_Default As Double, ByRef ValoreGrezzo As ULong, ByRef ValoreGrezzoDefault As ULong)

        Dim ValoreGrezzoForPhysicalValue As ULong
        Dim ValoreGrezzoDefaultForPhysicalValue As ULong
        Dim DataRow As DataRow

        Dim SC1 As ScaleConverter

        If Index_Linea = 0 Then
            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
            ' With virtual breakpoints, a header cell's value is just its index. For example,
            ' (0,3) returns 3 for both outputs, and the two raw outputs are left unchanged.
            If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then
                retValue_V_Righe_Dinamico = Index_Colonna
                retValue_V_Righe_Default = Index_Colonna
                Exit Sub
            End If

        ElseIf Index_Colonna = 0 Then

            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
            If AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then
                retValue_V_Righe_Dinamico = Index_Linea
                retValue_V_Righe_Default = Index_Linea
                Exit Sub
            End If

        Else

            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow

        End If

        ' Each raw value is converted using the byte length taken from the DataRow and its
        ' "Signed" column, so the same raw number can give different physical values on different
        ' axes.
        ValoreGrezzoForPhysicalValue = ArrayContent.Vettore_visualizzato(0, Index_Linea, Index_Colonna)

        retValue_V_Righe_Dinamico = SC1.BintoingDouble_X(ValoreGrezzoForPhysicalValue, Dialogs.CommonHelpers.GetTypeByteLength(DataRow), DataRow("Signed"))

        ValoreGrezzoDefaultForPhysicalValue = ArrayContent.Vettore_default(0, Index_Linea, Index_Colonna)
        retValue_V_Righe_Default = SC1.BintoingDouble_X(ValoreGrezzoDefaultForPhysicalValue, Dialogs.CommonHelpers.GetTypeByteLength(DataRow), DataRow("Signed"))
        ValoreGrezzo = ValoreGrezzoForPhysicalValue
        ValoreGrezzoDefault = ValoreGrezzoDefaultForPhysicalValue

    End Sub

    ''' <summary>
    ''' Uses the same scaling choice as GetCellBounds but ignores virtual breakpoints. It converts
    ''' only the displayed value and writes the label only when the grid is visible or Force is set.
    ''' </summary>
    Private Sub ComputeCellDisplayValue(Index_Linea As Integer, Index_Colonna As Integer, Optional Force As Boolean = False)

        Dim ValoreGrezzoForPhysicalValue As ULong
        Dim ValoreReale As Double
        Dim DataRow As DataRow

        Dim SC1 As ScaleConverter

        If Index_Linea = 0 Then
            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling1Object.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp1DataRow
        ElseIf Index_Colonna = 0 Then

            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScaling2Object.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementBp2DataRow
        Else


            SC1 = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementScalingVObject.Clone
            DataRow = AppState.DisplayState.FormStates(ArrayIndex).CalibrationArrayElementValuesDataRow

        End If

        ' With no converter there is nothing to show, so the label is left as it was.
        If SC1 Is Nothing Then
            Exit Sub
        End If
        ValoreGrezzoForPhysicalValue = ArrayContent.Vettore_visualizzato(0, Index_Linea, Index_Colonna)
        ValoreReale = SC1.BintoingDouble_X(ValoreGrezzoForPhysicalValue, Dialogs.CommonHelpers.GetTypeByteLength(DataRow), DataRow("Signed"))

        If IsGridVisible() Or Force Then
            SetCalibrationLabel(Index_Linea, Index_Colonna, ValoreReale)
        End If

    End Sub

    ''' <summary>
    ''' Maps 1-based array coordinates onto 0-based grid cells, so (2,3) selects Rows(1).Cells(2).
    ''' Header coordinates (0) are ignored, and the cell is selected only if both its row and its
    ''' column are visible.
    ''' </summary>
    Private Sub SelectCell(i1 As Integer, j1 As Integer)
        If i1 > 0 And j1 > 0 Then
            If Grid_New.Columns.Count > 0 Then
                If Grid_New.Columns(j1 - 1).Visible Then
                    If Grid_New.Rows(i1 - 1).Visible Then
                        Grid_New.CurrentCell = Grid_New.Rows(i1 - 1).Cells(j1 - 1)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The inverse of SelectCell. It yields (0,0) when there is no current cell or reading it
    ''' fails, and SelectCell treats that as a no-op.
    ''' </summary>
    Private Sub GetCurrentCellPosition(ByRef i1 As Integer, ByRef j1 As Integer)

        i1 = 0
        j1 = 0

        If Grid_New.CurrentCell IsNot Nothing Then
            Try
                i1 = Grid_New.CurrentCell.RowIndex + 1
                j1 = Grid_New.CurrentCell.ColumnIndex + 1
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The first parameter is the row and the second the column, matching how RefreshGridColors
    ''' calls it. If default 10 and displayed 12, the cell gets the plus colour; with displayed 8 it
    ''' gets the minus colour. Both flags are only ever set to True here, never cleared, so they add
    ''' up across calls.
    ''' </summary>
    Private Sub ApplyCellColor(j As Integer, ByVal i As Integer, CL As Color, ByRef Trovata As Boolean, ByRef Re_Calibra As Boolean) 'riquadri colore

        ' A cell equal to its default takes CL. This change raises Trovata but not Re_Calibra,
        ' because it is not a modification.
        If ArrayContent.Vettore_default(0, j, i) = ArrayContent.Vettore_visualizzato(0, j, i) Then
            If ArrayContent.Vettore_colori(0, j, i) <> CL Then
                ArrayContent.Vettore_colori(0, j, i) = CL
                Trovata = True
            End If
        Else
            Dim CCC As Color
            If ArrayContent.Vettore_default(0, j, i) < ArrayContent.Vettore_visualizzato(0, j, i) Then
                CCC = LorneNex.COLORE_MODIFICHE_PLUS
            Else
                CCC = LorneNex.COLORE_MODIFICHE_MINUS
            End If

            If ArrayContent.Vettore_colori(0, j, i) <> CCC Then
                ArrayContent.Vettore_colori(0, j, i) = CCC
                Trovata = True
                Re_Calibra = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads lngNumerobytes bytes from the device in chunks of lngNumeroBytes_Section. The
    ''' single-pass Do ... Loop While (False) lets any failure leave early through Exit Do, with the
    ''' result False and VectorArray untouched.
    ''' </summary>
    Private Function ReadMemoryBlock(strIndirizzo As String, lngStartAddress As ULong, lngNumerobytes As Integer, lngNumeroBytes_Section As Integer, Signed As Boolean, ByRef VectorArray() As Byte) As Boolean

        ' leggo dati dal device remoto

        Dim Buffer_read() As Byte
        Dim NumBytes As Integer

        Dim M_word As Integer
        Dim FBC As Integer
        Dim TRep As Integer
        Dim temp_read As Integer
        Dim TempArray() As Byte
        Dim i As Integer

        ReDim Buffer_read(-1)

        ReadMemoryBlock = False

        Do

            If lngNumeroBytes_Section = 0 Then
                Exit Do
            End If
            ' indirizzo <0 or non settato
            If lngStartAddress < 0 Or lngNumerobytes <= 0 Then
                Exit Do
            End If
            M_word = lngNumeroBytes_Section
            ' The chunk count is truncated and the remainder read last. For example, 10 bytes with
            ' 4-byte sections gives TRep 2 and FBC 2: two 4-byte reads, then one 2-byte read.
            TRep = Int(lngNumerobytes / M_word)
            FBC = lngNumerobytes - (M_word * TRep)

            ' Index 0 stays unused, so data sits at 1..lngNumerobytes, matching the 1-based device
            ' buffer.
            ReDim TempArray(0 To lngNumerobytes) ' lo spazio di definizione include lo zero

            ' grande blocco

            For i = 1 To TRep

                ' Only a return code of 1 counts as success; any other code ends the read.
                ReadMemoryBlock = App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(Signed, strIndirizzo, lngStartAddress, M_word, Buffer_read) = 1

                If Not ReadMemoryBlock Then
                    Exit Do
                End If

                ' In a 1-based buffer the upper bound equals the byte count, so a value different
                ' from the request means a short or long read, and the whole read fails.
                NumBytes = UBound(Buffer_read)
                If NumBytes <> M_word Then
                    ReadMemoryBlock = False
                    Exit Do
                End If

                System.Array.ConstrainedCopy(Buffer_read, 1, TempArray, temp_read + 1, NumBytes)

                temp_read = temp_read + NumBytes
                ' The device address advances by exactly one chunk, keeping the reads contiguous.
                lngStartAddress = lngStartAddress + M_word
            Next
            ' resto
            If FBC > 0 Then

                ReadMemoryBlock = App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(Signed, strIndirizzo, lngStartAddress, FBC, Buffer_read) = 1

                If Not ReadMemoryBlock Then
                    Exit Do
                End If

                NumBytes = UBound(Buffer_read)
                If NumBytes <> FBC Then
                    ReadMemoryBlock = False
                    Exit Do
                End If

                System.Array.ConstrainedCopy(Buffer_read, 1, TempArray, temp_read + 1, NumBytes)
                temp_read = temp_read + NumBytes

            End If
            ' VectorArray is resized and filled only after every chunk has arrived; in the example
            ' it spans 0 to 10, with the bytes at 1 to 10.
            ReDim VectorArray(0 To temp_read)
            System.Array.ConstrainedCopy(TempArray, 1, VectorArray, 1, temp_read)

        Loop While (False)

    End Function

    ''' <summary>
    ''' Both toolstrips feed the same dispatcher, and clicks are dropped while EventsHandling is
    ''' off.
    ''' </summary>
    Private Sub OnToolStripItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ToolStripVettore.ItemClicked
        If Not EventsHandling Then
            Exit Sub
        End If

        Dim Name As String

        Name = e.ClickedItem.Name

        HandleButtonCommand(Name)

    End Sub

    Private Sub OnToolStripLineItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ToolStripOnLine.ItemClicked
        If Not EventsHandling Then
            Exit Sub
        End If
        Dim Name As String

        Name = e.ClickedItem.Name

        HandleButtonCommand(Name)
    End Sub

    ''' <summary>
    ''' Does nothing unless Parola_Ok is set. Menu-button names are left to HandleMenuButtonCommand.
    ''' The listed buttons and BUTTON23 stay highlighted only while HandleToolbarCommand runs, while
    ''' every other button toggles its highlight on ToolStripVettore.
    ''' </summary>
    Private Sub HandleButtonCommand(Name As String)
        If Not AppState.DisplayState.FormStates(ArrayIndex).Base.Parola_Ok Then
            Return
        End If
        Select Case Name
            Case "BUTTON16",
                 "BUTTON17",
                 "BUTTON18",
                 "BUTTON19",
                 "BUTTON15",
                 "BUTTON32"
                Exit Sub
        End Select
        Select Case Name
            Case "BUTTON01",
                 "BUTTON02",
                 "BUTTON03",
                 "BUTTON08",
                 "BUTTON09",
                 "BUTTON24",
                 "BUTTON21"
                ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items(Name))
            Case "BUTTON23"
                ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripOnLine.Items(Name))

            Case Else
                If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(ToolStripVettore.Items(Name)) Then
                    ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items(Name))
                Else
                    ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items(Name))
                End If
        End Select
        HandleToolbarCommand(Name)

        Select Case Name
            Case "BUTTON01",
                 "BUTTON02",
                 "BUTTON03",
                 "BUTTON08",
                 "BUTTON09",
                 "BUTTON24",
                 "BUTTON21"
                ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items(Name))

            Case "BUTTON23"
                ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripOnLine.Items(Name))
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Acts only on the menu buttons. BUTTON15 toggles its highlight, while the others are
    ''' highlighted only while HandleMenuStrip2dCommand runs.
    ''' </summary>
    Private Sub HandleMenuButtonCommand(Name As String)

        ' Lets only the six menu-button names through. Unlike HandleButtonCommand, it does not
        ' check Parola_Ok or EventsHandling.
        Select Case Name
            Case "BUTTON16",
                "BUTTON17",
                "BUTTON18",
                "BUTTON19",
                "BUTTON15",
                "BUTTON32"
            Case Else
                Exit Sub
        End Select

        Select Case Name
            Case "BUTTON16",
                 "BUTTON17",
                 "BUTTON18",
                 "BUTTON19",
                 "BUTTON32"
                ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(MenuStrip2d.Items(Name))
            Case Else
                If ToolStripHighlighting.ToolStripHighlighter.IsNotHighlighted(MenuStrip2d.Items(Name)) Then
                    ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(MenuStrip2d.Items(Name))
                Else
                    ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(MenuStrip2d.Items(Name))
                End If
        End Select


        HandleMenuStrip2dCommand(Name)

        Select Case Name
            Case "BUTTON16",
                 "BUTTON17",
                 "BUTTON18",
                 "BUTTON19",
                 "BUTTON32"

                ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(MenuStrip2d.Items(Name))

            Case Else

        End Select

    End Sub


#End Region

#Region " GESTIONE SCALE DINAMICHE ********************************************"

#End Region

#End Region

#Region " LETTURA INDIRIZZO COMPLESSO Dinamico "


#End Region


End Class
End Namespace
