' Shows a modal text-input dialog and returns what the user entered. CustomInputBox packs its
' arguments into a FrmCustomInputBox_var_type object and gives it to the form. It loads
' language-dependent values scaled by a screen multiplier and then blocks in ShowDialog. The form
' writes resultValue, cancel and binaryModeSortDirection back into that same object, which the
' function reads before disposing the form.
Imports System.Windows.Forms
Imports LandaVik.AllegatiFileModule
Imports LandaVik.StringModule
Imports TorriRix.ValoriStringheModule
Imports TorriRix
Imports System.Data

Namespace IxneLor
Public Module CustomInputBoxModule
    Public Function CustomInputBox(owner As Form, mainmenu As DataSet, Linguasel As String, Prompt As String, titolo As String, note As String, [default] As String, ByRef cancel As Boolean, Optional multiline As Boolean = False, Optional passwordMode As Boolean = False, Optional binaryMode As Boolean = False, Optional ByRef binaryModeSortMode As Integer = 0) As String
        Dim CustomInputBoxVar As New CustomInputBoxModule.FrmCustomInputBox_var_type
        With CustomInputBoxVar
            .promptMessage = Prompt
            .title = titolo
            .notes = note
            .defaultValue = [default]
            ' The default's length is stored beside the value itself, and an empty default gives
            ' 0.
            .defaultLength = Len([default])
            ' Cancel starts false, so the caller sees true only if the dialog sets it.
            .cancel = False
            .multiline = multiline
            .passwordMode = passwordMode
            .binaryMode = binaryMode
            .binaryModeSortDirection = binaryModeSortMode
        End With
        Dim x As New FrmCustomInputBox
        x.Owner = owner
        x.frmCustomInputBox_var = CustomInputBoxVar
        ' The multiplier is based on the owner's screen and is passed to CaricoValori along with
        ' the menu data and language.
        Dim multiplier As Single = ScreenInfo.GetScreenBasedMultiplier(owner)
        x.CaricoValori(mainmenu, Linguasel, multiplier)
        x.ShowDialog()

        ' Trailing spaces are removed from the result. Cancel and the sort direction are copied
        ' back to the caller's ByRef arguments before the form is disposed.
        CustomInputBox = RTrim(x.frmCustomInputBox_var.resultValue)
        cancel = x.frmCustomInputBox_var.cancel
        binaryModeSortMode = x.frmCustomInputBox_var.binaryModeSortDirection
        x.Dispose()
    End Function

    ''' <summary>
    ''' Carries the dialog's inputs and outputs. The constructor fills every field, so strings start
    ''' empty rather than Nothing.
    ''' </summary>
    Public Class FrmCustomInputBox_var_type
        Public promptMessage As String
        Public title As String
        Public notes As String
        Public defaultValue As String
        Public defaultLength As Integer
        Public resultValue As String
        Public cancel As Boolean
        Public multiline As Boolean
        Public passwordMode As Boolean
        Public binaryMode As Boolean
        Public binaryModeSortDirection As Integer
        Public Sub New()
            promptMessage = ""
            title = ""
            notes = ""
            defaultValue = ""
            defaultLength = 0
            resultValue = ""
            cancel = False
            multiline = False
            passwordMode = False
            binaryMode = False
            binaryModeSortDirection = 0

        End Sub
    End Class
End Module
End Namespace
