' Shows the custom input form as a modal dialog owned by MainForm and passes its answer back.
' Settings are written into the form's frmCustomInputBox_var before it opens. The result, the
' cancel flag and the sort direction are read from that same object after it closes.
Namespace InputDialogs
Module InputBoxHelper
    Public Function ShowInputBox(ByVal prompt As String, ByVal title As String, ByVal notes As String, ByVal defaultValue As String, ByRef cancelled As Boolean, ByVal multiline As Boolean, ByVal passwordMode As Boolean, ByVal binaryMode As Boolean, ByRef sortDirection As Integer) As String
        Dim result As String
        Dim frm As IxneLor.FrmCustomInputBox = New IxneLor.FrmCustomInputBox()
        frm.frmCustomInputBox_var.promptMessage = prompt
        frm.frmCustomInputBox_var.notes = notes
        frm.frmCustomInputBox_var.title = title
        frm.frmCustomInputBox_var.defaultValue = defaultValue
        ' Len returns 0 when defaultValue is Nothing.
        frm.frmCustomInputBox_var.defaultLength = Len(defaultValue)
        frm.frmCustomInputBox_var.cancel = False
        frm.frmCustomInputBox_var.multiline = multiline
        frm.frmCustomInputBox_var.passwordMode = passwordMode
        frm.frmCustomInputBox_var.binaryMode = binaryMode
        frm.frmCustomInputBox_var.binaryModeSortDirection = sortDirection
        frm.CaricoValori(App.Data.StartupModule.SettingsDataSet, App.State.ApplicationState.LanguageCode, App.State.ApplicationState.LanguageSettings)
        frm.ShowDialog(My.Forms.MainForm)
        ' ShowDialog blocks until the form closes, so these reads get the user's final values.
        ' Trailing spaces are removed from the answer.
        result = RTrim(frm.frmCustomInputBox_var.resultValue)
        cancelled = frm.frmCustomInputBox_var.cancel
        ' sortDirection is both input and output: the caller's value seeds the form, and the
        ' form's final value is written back.
        sortDirection = frm.frmCustomInputBox_var.binaryModeSortDirection
        frm.Dispose()
        Return result
    End Function
End Module
End Namespace
