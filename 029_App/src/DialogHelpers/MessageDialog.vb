Namespace DialogHelpers
''' <summary>
''' The ASAP3 server's message boxes (texts from its language tables by message id) and the screen
''' scale its window is sized by.
''' </summary>
Module MessageDialog

    ''' <summary>
    ''' Screen resolution against the 96 dpi the forms are designed at: 120 dpi gives 1.25.
    ''' </summary>
    Public ScaleWidthFactor As Single = 1
    Public ScaleHeightFactor As Single = 1

    Public Sub Initialize()
        CalcScaleRate()
    End Sub

    Public Sub CalcScaleRate()
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            ScaleWidthFactor = g.DpiX / 96
            ScaleHeightFactor = g.DpiY / 96
        End Using
    End Sub

    ''' <summary>
    ''' Shows message id of the application table (or the common one) in the given language, under the
    ''' application's title, and returns the button pressed.
    ''' </summary>
    Public Function ShowErrorDialog(ByVal owner As Form, ByVal menuData As DataSet, ByVal commonMenuData As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, Optional ByVal args() As String = Nothing) As MsgBoxResult
        Return IxneLor.Dialogs.Gestione_MsgBox(owner, My.Application.Info.Title, menuData, commonMenuData, language, style, id, args)
    End Function

    Public Function ShowMessage(ByVal owner As Form, ByVal text As String, ByVal style As MsgBoxStyle, ByVal title As String) As MsgBoxResult
        Return MsgBox(text, style, title)
    End Function

    Public Function FormatValue(ByVal expression As Object, ByVal format As String) As String
        Return Strings.Format(expression, format)
    End Function

End Module
End Namespace
