' Fills the shared state with the prompt settings, shows the input form modally, then reads the
' result and acceptance flag back from that same state once the form closes.
Namespace InputDialogs
Module InputBoxHelper
    Public Function InputBox(ByRef prompt As String, ByRef title As String, ByRef defaultText As String, ByRef accepted As Boolean, Optional ByRef isPassword As Boolean = False, Optional ByRef allowEmpty As Boolean = False) As String
        With _state
            .Prompt = prompt
            .Title = title
            .DefaultText = defaultText
            .MaxLength = Len(defaultText)
            ' Resetting this before the dialog opens means a True left over from an earlier call
            ' is never returned.
            .Accepted = False
            .IsPassword = isPassword
            .AllowEmpty = allowEmpty
        End With
        custominputform.ShowDialog()
        ' Trailing spaces are trimmed from the returned text.
        InputBox = RTrim(_state.Result)
        accepted = _state.Accepted
    End Function

    Structure InputBoxState
        Dim Prompt As String
        Dim Title As String
        Dim DefaultText As String
        Dim MaxLength As Short
        Dim Result As String
        Dim Accepted As Boolean
        Dim IsPassword As Boolean
        Dim AllowEmpty As Boolean
    End Structure
    Public _state As InputBoxState

End Module
End Namespace
