' Lets the user choose an XSLT file for printer setup and shows whether the typed path exists. The
' browse handler configures the main form's shared open dialog and sets a shared flag while it is
' shown. On OK it saves the folder and file name to fields and device settings. Setting the path
' box's text runs the existence check.
Option Strict Off
Option Explicit On

Namespace PrintSetup
Partial Friend Class PrinterSetupForm
	Inherits System.Windows.Forms.Form
Private Sub BrowseXSLTFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseXSLTFile.Click
Dim Title As String
Dim oldcursor As Boolean
        Title = App.Menus.MenuTextHelper.GetOpenFileCommandText("OPEN_XSLT_TITLE", "STANDARD_OPEN")
        ' Clearing FileName keeps the shared dialog from preselecting a file left over from an
        ' earlier use.
        My.Forms.MainForm.FiledialogOpen.FileName = ""
        My.Forms.MainForm.FiledialogOpen.Title = Title
        My.Forms.MainForm.FiledialogOpen.DefaultExt = "XSLT"
        My.Forms.MainForm.FiledialogOpen.InitialDirectory = _xsltDirectory
        My.Forms.MainForm.FiledialogOpen.Filter = "XSLT (*.XSLT)|*.XSLT"
        My.Forms.MainForm.FiledialogOpen.RestoreDirectory = True
		' Keeps the previous flag value so it can be restored below instead of forcing False; this
		' also covers Cancel.
		oldcursor = CalibrationEditor.CalibrationHelpers.IsFileDialogOpen
		CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = True
        If My.Forms.MainForm.FiledialogOpen.ShowDialog(My.Forms.MainForm) = System.Windows.Forms.DialogResult.OK Then

            nome_file_XSLT.Text = My.Forms.MainForm.FiledialogOpen.FileName
            _xsltDirectory = IO.Path.GetDirectoryName(My.Forms.MainForm.FiledialogOpen.FileName)
            ' Only the name part is stored: "C:\x\a.XSLT" gives "a.XSLT", while the directory is
            ' "C:\x".
            _separatorText = IO.Path.GetFileName(My.Forms.MainForm.FiledialogOpen.FileName)
            'scrive setting
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.oCurrentDevice, "Printer Setup", "XSLTDirectory", _xsltDirectory, False, False)
            App.Data.StartupModule.DeviceXmlStore.Salva_Settaggi(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.oCurrentDevice, "Printer Setup", "XSLTFile", _separatorText, False, False)

        End If
        CalibrationEditor.CalibrationHelpers.IsFileDialogOpen = oldcursor
End Sub

Private Sub nome_file_XSLT_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nome_file_XSLT.TextChanged
        Try

            ' File.Exists returns False for empty or malformed paths, so an empty box also turns
            ' red.
            If IO.File.Exists(nome_file_XSLT.Text) Then
                nome_file_XSLT.BackColor = System.Drawing.SystemColors.Window
            Else
                nome_file_XSLT.BackColor = System.Drawing.Color.Red
            End If
        Catch ex As Exception
            ' Any error is logged and the path is then treated as missing.
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            nome_file_XSLT.BackColor = System.Drawing.Color.Red
        End Try
End Sub

Private Sub outputdevice_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles outputdevice.Enter

End Sub

End Class
End Namespace
