' Sorts arrays of value and index pairs in place with a recursive quicksort, one routine for
' Double keys and one for String keys, and offers two small array checks: whether an integer array
' contains a value, and whether two byte arrays are equal element by element. The sorts swap whole
' structures, so each Index stays paired with its Value; callers pass inclusive bounds.
Option Strict Off
Option Explicit On

Public Module ArrayModule
    ''' <summary>
    ''' Sorts MyArray(lngLBound..lngUBound) inclusive by Value, with the first element as pivot;
    ''' empty or one-element ranges return untouched and two elements are compared and swapped
    ''' directly. Example [3,1,4,2] on 0..3: pivot 3, the left scan stops at 4 and the right at 2,
    ''' and swapping gives [3,1,2,4]; the scans then cross at 3 and 2, the pivot goes to slot 2
    ''' giving [2,1,3,4], and 0..1 and 3..3 recurse.
    ''' </summary>
    Public Sub QuickSortNumbers(ByRef MyArray() As QtypElement, ByVal lngLBound As Int32, ByVal lngUBound As Int32)
        Dim vntPivot As QtypElement, _
            lngLeft As Int32, _
            lngRight As Int32
        Dim ele As QtypElement

        If lngLBound < lngUBound Then
            lngLeft = lngLBound + 1
            If lngUBound = lngLeft Then
                If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                    ele = MyArray(lngLBound)
                    MyArray(lngLBound) = MyArray(lngUBound)
                    MyArray(lngUBound) = ele
                End If
            Else
                vntPivot = MyArray(lngLBound)
                lngRight = lngUBound
                ' The left scan looks for the first element above the pivot but stops at
                ' lngUBound, so it cannot leave the range.
                Do Until ((MyArray(lngLeft).Value > vntPivot.Value) Or (lngLeft >= lngUBound))
                    lngLeft = lngLeft + 1
                Loop
                ' No bound check is needed here: the pivot itself sits at lngLBound and satisfies
                ' <= pivot, so the scan halts there at the latest.
                Do Until MyArray(lngRight).Value <= vntPivot.Value
                    lngRight = lngRight - 1
                Loop
                Do While lngLeft < lngRight
                    ele = MyArray(lngLeft)
                    MyArray(lngLeft) = MyArray(lngRight)
                    MyArray(lngRight) = ele

                    Do
                        lngLeft = lngLeft + 1
                    Loop Until MyArray(lngLeft).Value > vntPivot.Value

                    Do
                        lngRight = lngRight - 1
                    Loop Until MyArray(lngRight).Value <= vntPivot.Value
                Loop

                'metti il pivot al suo posto definitivo e chiama la funzione in maniera ricorsiva
                ele = MyArray(lngRight)
                ' After the scans cross, lngRight marks the last element not above the pivot, so
                ' swapping it with lngLBound puts the pivot where every element to its left is <=
                ' and every element to its right is >.
                MyArray(lngRight) = MyArray(lngLBound)
                MyArray(lngLBound) = ele

                QuickSortNumbers(MyArray, lngLBound, lngRight - 1)
                QuickSortNumbers(MyArray, lngRight + 1, lngUBound)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same partitioning scheme as QuickSortNumbers, ordering by the String Value with VB's &gt;
    ''' and &lt;= string operators.
    ''' </summary>
    Public Sub QuickSortStrings(ByRef MyArray() As QtypElementString, ByVal lngLBound As Int32, ByVal lngUBound As Int32)
        Dim vntPivot As QtypElementString, _
            lngLeft As Int32, _
            lngRight As Int32
        Dim ele As QtypElementString

        If lngLBound < lngUBound Then
            lngLeft = lngLBound + 1
            If lngUBound = lngLeft Then
                If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                    ele = MyArray(lngLBound)
                    MyArray(lngLBound) = MyArray(lngUBound)
                    MyArray(lngUBound) = ele
                End If
            Else
                vntPivot = MyArray(lngLBound)
                lngRight = lngUBound
                Do Until ((MyArray(lngLeft).Value > vntPivot.Value) Or (lngLeft >= lngUBound))
                    lngLeft = lngLeft + 1
                Loop
                Do Until MyArray(lngRight).Value <= vntPivot.Value
                    lngRight = lngRight - 1
                Loop
                Do While lngLeft < lngRight
                    ele = MyArray(lngLeft)
                    MyArray(lngLeft) = MyArray(lngRight)
                    MyArray(lngRight) = ele

                    Do
                        lngLeft = lngLeft + 1
                    Loop While MyArray(lngLeft).Value <= vntPivot.Value

                    Do
                        lngRight = lngRight - 1
                    Loop While MyArray(lngRight).Value > vntPivot.Value
                Loop

                'metti il pivot al suo posto definitivo e chiama la funzione in maniera ricorsiva
                ele = MyArray(lngRight)
                MyArray(lngRight) = MyArray(lngLBound)
                MyArray(lngLBound) = ele

                QuickSortStrings(MyArray, lngLBound, lngRight - 1)
                QuickSortStrings(MyArray, lngRight + 1, lngUBound)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sort item: Value is the key compared by QuickSortNumbers, and Index rides along unchanged
    ''' through every swap.
    ''' </summary>
    Public Structure QtypElement
        Dim Value As Double
        Dim Index As Int32
    End Structure
    Public Structure QtypElementString
        Dim Value As String
        Dim Index As Int32
    End Structure
    ''' <summary>
    ''' Returns True when ValueIndex occurs in Ai; zero counts as found whenever Ai has at least one
    ''' element, while an empty array gives False for every value, zero included.
    ''' </summary>
    Public Function GroupArrayINTContieneCommon(ByVal Ai() As Int32, ByVal ValueIndex As Int32) As Boolean
        'Verifica se l'array è vuoto
        If Ai.Length > 0 Then
            If ValueIndex = 0 Then Return True
            'Cicla all'interno del'array di valori
            For nCount As Int32 = 0 To UBound(Ai)
                If Ai(nCount) = ValueIndex Then
                    Return True 'Trovato il valore, è già presente
                End If
            Next nCount
        End If
        'Nessun caso particolare
        Return False
    End Function
    ''' <summary>
    ''' Checking the length first keeps the loop from indexing past the shorter array; two empty
    ''' arrays compare equal.
    ''' </summary>
    Public Function ByteArrayCompare(ByVal a1() As Byte, ByVal a2() As Byte) As Boolean
        'Control comparison
        If (a1.Length <> a2.Length) Then Return False
        'Compare
        For nCount As Int32 = 0 To (a1.Length - 1)
            If a1(nCount) <> a2(nCount) Then Return False
        Next nCount
        'Match
        Return True
    End Function

End Module
