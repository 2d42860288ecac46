' Backs a device editor window whose constructor builds its controls, whose SetBusy mirrors a busy
' flag into _isInitialized, and whose SaveXmlFile runs a save dialog and writes the chosen result
' back into the caller's filename variable.
Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    Public WithEvents CanIDBaseToEcu_App As System.Windows.Forms.TextBox
    Public WithEvents LabelIndcanbaseLabel_ECU_PC As System.Windows.Forms.Label
    Public WithEvents CanIDBaseToPC_App As System.Windows.Forms.TextBox
    Public WithEvents ELVENO_id_label As System.Windows.Forms.Label
    Public WithEvents CanAdrBox As System.Windows.Forms.TextBox
    Public WithEvents LabelDataBitrate_App As Label
    Public WithEvents DataBitRate_App As ComboBox
    Public WithEvents LabelDataBitrate_Kernel As Label
    Public WithEvents DataBitRate_Kernel As ComboBox

#Region " Variables "

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' _isInitialized ends equal to busy.
    ''' </summary>
    Private Sub SetBusy(ByVal busy As Boolean)
        If busy = True Then
            If _isInitialized = False Then _isInitialized = True
        Else
            If _isInitialized = True Then _isInitialized = False
        End If
    End Sub

#Region " Salva "

    Public Function SaveXmlFile(ByRef filename As String) As Boolean
        Dim SaveType As String = ""
        ' Only the name is offered as default, e.g. "C:\a\b.xml" gives "b.xml".
        Dim nomefile As String = System.IO.Path.GetFileName(filename)
        ' The filter becomes "XML file (*.XML)|*.XML".
        Dim CurrentFilter As String = ".XML".Replace(".", "") & " file (*.XML)|*.XML"
        ' A False result returns False and leaves filename untouched.
        If GallaNor.DialogModule.SalvaFile(IxdeLio.Generico.SharedVars.CurrentForm, SaveType, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(IxdeLio.Generico.SharedVars, "SAVE_1252_TITLE", "STANDARD_SAVE"), nomefile, ".XML".Replace(".", ""), CurrentFilter, "", False) = False Then Return False
        ' Because filename is ByRef, the caller receives SaveType.
        filename = SaveType
        Return True
    End Function

#End Region

End Class
End Namespace
