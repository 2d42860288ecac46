Imports LandaVik
Imports TorriRix
Imports ECTDbClassLibrary
Imports GallaNor
Imports IxneLor
Namespace Utilities
Public Module CommonHelpers

    ''' <summary>
    ''' On a tie value1 is returned, and neither argument is changed despite ByRef.
    ''' </summary>
    Public Function Max(ByRef value1 As Integer, ByRef value2 As Integer) As Integer

        If value1 >= value2 Then
            Max = value1
        Else
            Max = value2
        End If

    End Function

    Public Function Min(ByRef value1 As Integer, ByRef value2 As Integer) As Integer

        If value1 <= value2 Then
            Min = value1
        Else
            Min = value2
        End If

    End Function

    Public Sub ReplaceAllOccurrences(ByRef source As String, ByRef searchFor As String, ByRef replaceWith As String)
        '         ******************************************************************************
        '         Replaces all matches of a string contained in another string with a new string.
        '         Arguments:
        '             [string_to_be_searched], [string_to_be_seached_for], [string_that_replaces]
        '             [string_that_replaces] can be Nothing.
        '         Return value:
        '             [string_to_be_searched] with replacements made or original string
        '             if it does not contain [string_to_be_seached_for].
        '         ******************************************************************************
        Dim iPos As Integer
        Dim sStrTmp_1 As String
        Dim sStrTmp_2 As String
        Dim iStart As Integer = 1

        ' If [string_to_be_seached_for] equals [string_that_replaces] (ignoring case),
        ' nothing is replaced.
        If StrConv(searchFor, vbUpperCase) = StrConv(replaceWith, vbUpperCase) Then
            Exit Sub
        End If

        If Len(searchFor) = 0 OrElse InStr(source, searchFor) = 0 Then
            Exit Sub
        End If

Rest:
        ' [string_to_be_seached_for] is in [string_to_be_searched]. Replace all occurrances of 
        ' [string_to_be_seached_for] in [string_to_be_searched] with [string_that_replaces]
        iPos = InStr(iStart, source, searchFor)
        If iPos > 1 Then
            ' iPos is 1-based, so a match at position 1 leaves no prefix.
            sStrTmp_1 = Left(source, iPos - 1)
        Else
            sStrTmp_1 = ""
        End If
        ' Example: source "abcde" with searchFor "cd" gives iPos 3; 3 + 2 - 1 = 4 < 5, so the tail
        ' is Right(source, 1) = "e".
        If (iPos + Len(searchFor) - 1) < Len(source) Then
            sStrTmp_2 = Right(source, Len(source) - (iPos + Len(searchFor)) + 1)
        Else
            sStrTmp_2 = ""
        End If
        source = sStrTmp_1 & replaceWith & sStrTmp_2
        iStart = Len(sStrTmp_1) + Len(replaceWith) + 1

        ' Each pass resumes after the inserted replacement, so text it contributes is not
        ' matched again.
        If InStr(iStart, source, searchFor) > 0 Then
            GoTo Rest
        End If

        Exit Sub

    End Sub

    Public Function AlwaysFalse() As Boolean

        AlwaysFalse = False

    End Function

    Public Sub SplitPath(ByRef fullPath As String, ByRef directory As String, ByRef fileName As String, ByRef extension As String, ByRef flag As Boolean)
        ' For a root path such as "C:\", GetDirectoryName returns Nothing.
        directory = System.IO.Path.GetDirectoryName(fullPath)
        fileName = System.IO.Path.GetFileName(fullPath)
        extension = System.IO.Path.GetExtension(fullPath)
        extension = extension.TrimStart(New Char() {"."c})

    End Sub

End Module
End Namespace
