' Gives the editor's other names for its message, input, clipboard and start-up helpers, and each
' one only forwards its arguments unchanged. Five message functions go to ShowDatabaseMessage, two
' input functions go to ShowInputBox, and three clipboard members go to SetClipboardValues or
' GetClipboardValues. Initialize and ResizeMeWithScaleFactorLarge both run InitializeDpiScale.
' None of them keeps state, so a change of behaviour belongs in the shared helper, not here.
Namespace App.Messages
Partial Module GeneralUtilities

    ' The editor calls its message, input and clipboard helpers under other names as well; each of these is the
    ' helper above it names.

    Public Function ShowMessage(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal messageArgs As String() = Nothing) As MsgBoxResult
        ' Returns the button ShowDatabaseMessage reports; an omitted messageArgs reaches it as
        ' Nothing.
        Return ShowDatabaseMessage(owner, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
    End Function

    Public Function ShowMessageBox(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal messageArgs As String() = Nothing) As MsgBoxResult
        Return ShowDatabaseMessage(owner, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
    End Function

    ''' <summary>
    ''' Unlike the other message functions, this takes messageArgs as a ParamArray, so callers may
    ''' list the arguments one by one; with none given, an empty array instead of Nothing reaches
    ''' ShowDatabaseMessage.
    ''' </summary>
    Public Function GetErrMsgWinDic_MSGBOX(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, ByVal ParamArray messageArgs As String()) As MsgBoxResult
        Return ShowDatabaseMessage(owner, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
    End Function

    Public Function MessaggioProblemaDatabase(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal messageArgs As String() = Nothing) As MsgBoxResult
        Return ShowDatabaseMessage(owner, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
    End Function

    Public Function viewModelessMsgBox(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal messageArgs As String() = Nothing) As MsgBoxResult
        Return ShowDatabaseMessage(owner, messageData, localizedData, messageKey, style, messageNumber, messageArgs)
    End Function

    ''' <summary>
    ''' resultFlag is ByRef here, so it can bring a value back to the caller only if ShowInputBox
    ''' also takes it by reference; a caller that leaves it out gets no result flag.
    ''' </summary>
    Public Function ShowLocalizedInputBox(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal messageNumber As Short, ByVal messageArgs As String(), ByVal defaultValue As String, ByVal inputFormat As String, Optional ByRef resultFlag As Boolean = False, Optional ByVal optionFlag As Boolean = False) As String
        Return ShowInputBox(owner, messageData, localizedData, messageKey, messageNumber, messageArgs, defaultValue, inputFormat, resultFlag, optionFlag)
    End Function

    Public Function ShowLocalizedInput(ByVal owner As System.Windows.Forms.Form, ByVal messageData As System.Data.DataSet, ByVal localizedData As System.Data.DataSet, ByVal messageKey As String, ByVal messageNumber As Short, ByVal messageArgs As String(), ByVal defaultValue As String, ByVal inputFormat As String, Optional ByRef resultFlag As Boolean = False, Optional ByVal optionFlag As Boolean = False) As String
        Return ShowInputBox(owner, messageData, localizedData, messageKey, messageNumber, messageArgs, defaultValue, inputFormat, resultFlag, optionFlag)
    End Function

    Public Sub CopyLinesToClipboard(ByVal values As String(), ByVal separator As String)
        SetClipboardValues(values, separator)
    End Sub

    Public Function GetClipboardLines(ByVal separator As String) As String()
        Return GetClipboardValues(separator)
    End Function

    ''' <summary>
    ''' Returns the same split as GetClipboardLines: both hand the separator to GetClipboardValues
    ''' and return its array as it is.
    ''' </summary>
    Public Function SplitClipboardText(ByVal separator As String) As String()
        Return GetClipboardValues(separator)
    End Function

    Public Sub Initialize()
        InitializeDpiScale()
    End Sub

    ''' <summary>
    ''' Despite the name, this resizes nothing itself: it recomputes the DPI scale exactly as
    ''' Initialize does, so calling it again simply repeats that computation.
    ''' </summary>
    Public Sub ResizeMeWithScaleFactorLarge()
        InitializeDpiScale()
    End Sub

End Module
End Namespace
