' Wraps the two Dialogs.Gestione_MsgBox calls so that the caller's flag, passed ByRef, reads True
' while the box is open. When the box closes, the flag is set back to the value it had before the
' call. If Gestione_MsgBox throws, the restore line is not reached and the flag stays True.
Imports IxneLor

Namespace ECTDbClassLibrary
Public Module CymeTix

    ''' <summary>Gestisce le dialog prendendo in considerazione il flag DB.DialogIsActive.
    ''' Utilizzato solo con siSmartMsgBox (presente nelle classi low livello).
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal CurrentForm As System.Windows.Forms.Form, ByRef extern_DialogIsActive As Boolean, ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "") As MsgBoxResult
        Dim old_DialogIsActive As Boolean
        ' Saving the prior value, rather than writing False afterwards, keeps nested calls right:
        ' an outer True is still True when an inner box closes.
        old_DialogIsActive = extern_DialogIsActive
        extern_DialogIsActive = True

        Dim Icone As System.Windows.Forms.MessageBoxIcon
        ' This overload always shows no icon; Title defaults to an empty string.
        Icone = MessageBoxIcon.None

        Filtered_Gestione_MsgBox = Dialogs.Gestione_MsgBox(CurrentForm, Title, Prompt, Buttons, Icone)

        extern_DialogIsActive = old_DialogIsActive

    End Function

    ''' <summary>
    ''' Passes the menu DataSets, language, ID and Arg straight to Gestione_MsgBox, always with
    ''' My.Application.Info.Title as the title.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal CurrentForm As System.Windows.Forms.Form, ByRef extern_DialogIsActive As Boolean, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, ByVal ParamArray Arg() As String) As MsgBoxResult
        Dim old_DialogIsActive As Boolean
        old_DialogIsActive = extern_DialogIsActive
        extern_DialogIsActive = True

        Filtered_Gestione_MsgBox = Dialogs.Gestione_MsgBox(CurrentForm, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)

        extern_DialogIsActive = old_DialogIsActive

    End Function


End Module
End Namespace
