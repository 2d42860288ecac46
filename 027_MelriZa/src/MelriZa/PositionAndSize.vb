' Four comparers order PositionAndSize boxes for the non-generic IComparer sorts.
' PositionComparerLeft and PositionComparerTop order boxes strictly by their left or top edge. The
' Middle variants treat two boxes as equal unless the later one starts past the earlier one's half
' width or half height. Boxes that overlap that much count as the same column or row.
Namespace MelriZa
    ''' <summary>
    ''' None of the comparers read Index, so a sorted entry still carries the position it had before
    ''' the sort.
    ''' </summary>
    Public Class PositionAndSize
        Public Left As Integer
        Public Top As Integer
        Public Width As Integer
        Public Height As Integer
        Public Index As Integer

        Public Sub New(ByVal left_in As Integer, ByVal top_in As Integer, ByVal width_in As Integer, ByVal height_in As Integer, ByVal Index_in As Integer)
            Left = left_in
            Top = top_in
            Width = width_in
            Height = height_in
            Index = Index_in
        End Sub

        Public Function GetLeft() As Integer
            Return Left
        End Function

        Public Function GetTop() As Integer
            Return Top
        End Function

        Public Function GetWidth() As Integer
            Return Width
        End Function

        Public Function GetHeight() As Integer
            Return Height
        End Function
    End Class

    Public Class PositionComparerLeft
        Implements IComparer

        ''' <summary>
        ''' Both arguments must be PositionAndSize objects; a Nothing argument fails at the first
        ''' GetLeft call.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first As PositionAndSize = CType(x, PositionAndSize)
            Dim second As PositionAndSize = CType(y, PositionAndSize)
            If first.GetLeft() < second.GetLeft() Then
                Return -1
            ElseIf first.GetLeft() > second.GetLeft() Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    Public Class PositionComparerLeftMiddle
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first As PositionAndSize = CType(x, PositionAndSize)
            Dim second As PositionAndSize = CType(y, PositionAndSize)
            ' Width / 2 is Double division, and And evaluates both sides. Example: first has Left
            ' 10 and Width 40, so its midpoint is 30. A second box at Left 25 returns 0 because 25
            ' is not above 30. At Left 35 the result is -1.
            If first.GetLeft() < second.GetLeft() And second.GetLeft() > first.GetLeft() + first.GetWidth() / 2 Then
                Return -1
            ElseIf second.GetLeft() < first.GetLeft() And first.GetLeft() > second.GetLeft() + second.GetWidth() / 2 Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    Public Class PositionComparerTop
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first As PositionAndSize = CType(x, PositionAndSize)
            Dim second As PositionAndSize = CType(y, PositionAndSize)
            If first.GetTop() < second.GetTop() Then
                Return -1
            ElseIf first.GetTop() > second.GetTop() Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    Public Class PositionComparerTopMiddle
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first As PositionAndSize = CType(x, PositionAndSize)
            Dim second As PositionAndSize = CType(y, PositionAndSize)
            ' Same test on the vertical axis. With first at Top 0 and Height 20, a second box at
            ' Top 8 compares equal and one at Top 12 returns -1.
            If first.GetTop() < second.GetTop() And second.GetTop() > first.GetTop() + first.GetHeight() / 2 Then
                Return -1
            ElseIf second.GetTop() < first.GetTop() And first.GetTop() > second.GetTop() + second.GetHeight() / 2 Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
End Namespace
