' Wraps localized menu-text lookups and the input box so callers need only the shared-variables
' object. Text comes from GetMenuItem, using the application menu data set and the language held
' in IxdeLioSharedVariablesClass. The input box wrapper also marks a dialog as active on that same
' object while the box runs.
Imports GallaNor.EvneZa
Imports LandaVik.StringModule
Imports IxneLor.Dialogs
Imports System.Windows.Forms.Form


Namespace ECTDbClassLibrary
Public Module IxdeLioSharedFunctionsModule

    Public Function Determina_titolo_filedialog(ByVal ShaderVars As IxdeLioSharedVariablesClass, ByVal ID As String, Optional IDDefault As String = "") As String
        ' The table is always CmdOpenFile; only the entry ID varies.
        Return GetMenuItem(ShaderVars.ApplicationMenu, "CmdOpenFile", ShaderVars.Extern_LinguaSel, ID, IDDefault)
    End Function

    Public Function VoceDiDatabaseMenu(ByVal ShaderVars As IxdeLioSharedVariablesClass, ByVal TABELLA As String, ByVal VOCE As String, Optional ByVal arg() As String = Nothing) As String
        ' Escaped newline sequences in the stored text become real line breaks, so multi-line
        ' messages show correctly.
        Return ReplaceNewLineEscapeWithEnvironmentNewLine(GetMenuItem(ShaderVars.ApplicationMenu, TABELLA, ShaderVars.Extern_LinguaSel, VOCE, , arg))
    End Function

    Public Function Filtered_Gestione_InputBox(ByVal SharedVars As IxdeLioSharedVariablesClass, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String
        ' The old flag is saved and restored, not cleared, so a box opened while another dialog is
        ' active leaves the flag set afterwards.
        Dim Old_extern_DialogIsActive As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        ' Menus come from SharedVars, and the result is trimmed. cancelinout is passed on by
        ' reference, so any change the box makes reaches the caller.
        Filtered_Gestione_InputBox = Trim(Gestione_InputBox(SharedVars.CurrentForm, My.Application.Info.Title, SharedVars.ApplicationMenu, SharedVars.CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode))
        SharedVars.extern_DialogIsActive = Old_extern_DialogIsActive

    End Function

End Module
End Namespace
