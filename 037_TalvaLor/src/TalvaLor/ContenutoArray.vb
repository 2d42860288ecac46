' Holds three parallel grids for each window: displayed integers, default integers and colours,
' each a three-dimensional array indexed by window, row and column. The constructor fixes the
' window range and gives each window a single cell. Dimensioni_vettore_visualizzato enlarges all
' three grids together, so they always share the same bounds, and its copy loops depend on that.
' The indexed properties read and write single cells, and the UBound functions expose the bounds
' that callers loop over.
Namespace TalvaLor
Public Class ContenutoArray
    Private valoriVisualizzati(,,) As Integer
    Private valoriDefault(,,) As Integer
    Private valoriColori(,,) As Color
    ''' <summary>
    ''' d is the 1-based dimension, as in UBound: 1 for window, 2 for row and 3 for column. The
    ''' number of entries along it is the bound plus one.
    ''' </summary>
    Public Function UBound_vettore_default(d As Integer) As Integer
        Return UBound(valoriDefault, d)
    End Function
    Public Function UBound_vettore_visualizzato(d As Integer) As Integer
        Return UBound(valoriVisualizzati, d)
    End Function
    Public Function UBound_vettore_colori(d As Integer) As Integer
        Return UBound(valoriColori, d)
    End Function
#Disable Warning BC40005 ' Si consiglia di far sì che gli identificatori secondari delle proprietà differiscano solo per maiuscole/minuscole. 
    ''' <summary>
    ''' Being Default, obj(f, r, c) reads or writes this grid. As with the other two properties, an
    ''' index past the current bounds throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Vettore_visualizzato(finestra As Integer, row As Integer, Col As Integer) As Integer
#Enable Warning BC40005 ' Si consiglia di far sì che gli identificatori secondari delle proprietà differiscano solo per maiuscole/minuscole. 
        Get
            Return valoriVisualizzati(finestra, row, Col)
        End Get
        Set(value As Integer)
            valoriVisualizzati(finestra, row, Col) = value
        End Set
    End Property
    Public Property Vettore_default(finestra As Integer, row As Integer, Col As Integer) As Integer
        Get
            Return valoriDefault(finestra, row, Col)
        End Get
        Set(value As Integer)
            valoriDefault(finestra, row, Col) = value
        End Set
    End Property
    Public Property Vettore_colori(finestra As Integer, row As Integer, Col As Integer) As Color
        Get
            Return valoriColori(finestra, row, Col)
        End Get
        Set(value As Color)
            valoriColori(finestra, row, Col) = value
        End Set
    End Property
    ''' <summary>
    ''' Always copies rowCount and colCount to the two ByRef outputs, but grows the grids only when
    ''' either one exceeds the current bound. The window bound never changes and nothing ever
    ''' shrinks. The counts act as upper bounds, so rowCount 5 allows rows 0 to 5.
    ''' </summary>
    Public Sub Dimensioni_vettore_visualizzato(rowCount As Integer, colCount As Integer, ByRef fstate_GridTotRows As Integer, ByRef fstate_GridTotCols As Integer)
        fstate_GridTotRows = rowCount
        fstate_GridTotCols = colCount
        If (fstate_GridTotRows > UBound(valoriVisualizzati, 2) Or fstate_GridTotCols > UBound(valoriVisualizzati, 3)) Then
            Dim temp(,,) As Integer
            Dim temp_colori(,,) As Color
            Dim x, y, z As Integer
            Dim ris1, ris2 As Integer
            ' Each dimension takes the larger of the request and the current bound. For example,
            ' bounds (3, 4, 2) and a call with 2 and 6 give new bounds (3, 4, 6).
            If fstate_GridTotRows > UBound(valoriVisualizzati, 2) Then ris1 = fstate_GridTotRows Else ris1 = UBound(valoriVisualizzati, 2)
            If fstate_GridTotCols > UBound(valoriVisualizzati, 3) Then ris2 = fstate_GridTotCols Else ris2 = UBound(valoriVisualizzati, 3)
            ' ReDim Preserve can change only the last dimension, and the rows may grow here. So
            ' each array is copied out, re-created empty and copied back by hand, and new cells
            ' end up 0 or an empty Color.
            ReDim temp(UBound(valoriVisualizzati, 1), ris1, ris2)
            ReDim temp_colori(UBound(valoriVisualizzati, 1), ris1, ris2)
            'copio in un array temporaneo
            For y = 0 To UBound(valoriVisualizzati, 1)
                For x = 0 To UBound(valoriVisualizzati, 2)
                    For z = 0 To UBound(valoriVisualizzati, 3)
                        temp(y, x, z) = valoriVisualizzati(y, x, z)
                    Next
                Next
            Next
            'genero l'array allargato 
            ReDim valoriVisualizzati(UBound(valoriVisualizzati, 1), ris1, ris2)
            'assegno i valori dell'array principale
            For y = 0 To UBound(valoriVisualizzati, 1)
                For x = 0 To UBound(valoriVisualizzati, 2)
                    For z = 0 To UBound(valoriVisualizzati, 3)
                        valoriVisualizzati(y, x, z) = temp(y, x, z)
                    Next
                Next
            Next
            'copio in un array temporaneo
            For y = 0 To UBound(valoriDefault, 1)
                For x = 0 To UBound(valoriDefault, 2)
                    For z = 0 To UBound(valoriDefault, 3)
                        temp(y, x, z) = valoriDefault(y, x, z)
                    Next
                Next
            Next
            'genero l'array allargato 
            ReDim valoriDefault(UBound(valoriDefault, 1), ris1, ris2)
            'assegno i valori dell'array principale
            For y = 0 To UBound(valoriDefault, 1)
                For x = 0 To UBound(valoriDefault, 2)
                    For z = 0 To UBound(valoriDefault, 3)
                        valoriDefault(y, x, z) = temp(y, x, z)
                    Next
                Next
            Next

            'colori
            'copio in un array temporaneo
            For y = 0 To UBound(valoriColori, 1)
                For x = 0 To UBound(valoriColori, 2)
                    For z = 0 To UBound(valoriColori, 3)
                        temp_colori(y, x, z) = valoriColori(y, x, z)
                    Next
                Next
            Next
            'genero l'array allargato 
            ReDim valoriColori(UBound(valoriColori, 1), ris1, ris2)
            'assegno i valori dell'array principale
            For y = 0 To UBound(valoriColori, 1)
                For x = 0 To UBound(valoriColori, 2)
                    For z = 0 To UBound(valoriColori, 3)
                        valoriColori(y, x, z) = temp_colori(y, x, z)
                    Next
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' max_num_finestre is the highest window index, so windows 0 to max_num_finestre exist. Each
    ''' has only row 0 and column 0 until Dimensioni_vettore_visualizzato grows them.
    ''' </summary>
    Public Sub New(max_num_finestre As Integer)
        MyBase.New()
        ReDim valoriVisualizzati(-1, -1, -1)
        ReDim valoriDefault(-1, -1, -1)
        ReDim valoriVisualizzati(max_num_finestre, 0, 0)
        ReDim valoriDefault(max_num_finestre, 0, 0)
        ReDim valoriColori(max_num_finestre, 0, 0)
    End Sub
End Class
End Namespace
