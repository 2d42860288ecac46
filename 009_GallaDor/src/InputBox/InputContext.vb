Namespace InputBox
''' <summary>
''' The request InputBoxForm shows and answers: the caller fills it, shows the form, then reads Result
''' and Cancelled.
''' </summary>
Module InputContext

    Public Class InputRequest
        Public PromptText As String = ""
        Public Title As String = ""
        Public DefaultValue As String = ""
        ''' <summary>The preset shown is cut to this many characters (the default text's length).</summary>
        Public MaxLength As Integer
        Public Multiline As Boolean
        Public IsPassword As Boolean
        Public Result As String = ""
        Public Cancelled As Boolean
    End Class

    Public Request As New InputRequest

    ''' <summary>
    ''' Asks for a text (masked when isPassword) and returns it; cancelled tells whether the dialog was
    ''' cancelled, in which case the default value comes back.
    ''' </summary>
    Public Function InputBoxPW(ByVal prompt As String, ByVal title As String, ByVal defaultValue As String, ByRef cancelled As Boolean, ByVal multiline As Boolean, ByVal isPassword As Boolean) As String
        Request = New InputRequest With {.PromptText = prompt, .Title = title, .DefaultValue = defaultValue, .MaxLength = Len(defaultValue),
                                         .Multiline = multiline, .IsPassword = isPassword, .Result = defaultValue}
        Using form As New InputBoxForm
            form.ShowDialog()
        End Using
        cancelled = Request.Cancelled
        Return Request.Result
    End Function

End Module
End Namespace
