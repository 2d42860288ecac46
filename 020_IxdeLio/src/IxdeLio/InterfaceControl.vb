' A user control for editing the foreground and background colors of a name box and a value box,
' and storing each chosen color as a string in the first row of the current device's "TabCan"
' table. Four click handlers share one color dialog and follow the same steps: preset the dialog
' from the box, show it while raising the shared dialog-active flag, convert the pick to an
' integer, repaint the box, and write the integer back only when it differs.
Imports System.Windows.Forms
Imports IxneLor.FormAndControlModule
Imports Generico.SharedVars
Imports DeviceCalibration
Imports DeviceContext
Namespace IxdeLio
Public Class InterfaceControl

    Private Sub InterfaceControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Localizes the control's captions using the "frmDeviceEditor" key, so the control uses
        ' the same text entries as that editor.
        Call Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        Call CalibrationImporter.ApplyTabOrderScheme(Me)

    End Sub

    Private Sub ColoreNomeFore_Click(sender As Object, e As EventArgs) Handles ColoreNomeFore.Click
        Dim Intcolor As Integer

        ' Presetting from the box means a cancelled dialog returns the current color, since the
        ' dialog result is never read.
        dlgColor.Color = nametxt.ForeColor
        ' Saves the old flag and restores it instead of clearing it, so a dialog nested inside
        ' another one leaves the outer flag set.
        Dim OldDialogIsActive As Boolean = SharedVars.Extern_DialogIsActive
        SharedVars.Extern_DialogIsActive = True
        dlgColor.ShowDialog(SharedVars.CurrentForm)
        SharedVars.Extern_DialogIsActive = OldDialogIsActive
        Intcolor = GetIntColorFromNET(dlgColor.Color)

        ' Repaints from the converted integer, so the box shows the value that will be stored.
        nametxt.ForeColor = GetNETColorFromInt(Intcolor)

        ' Compares as strings: a stored "255" against CStr(255) matches, so the change flag is not
        ' raised.
        If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoMisure")) <> CStr(Intcolor) Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoMisure") = CStr(Intcolor)
            Call CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub


    ''' <summary>
    ''' Same flow as the name foreground handler, writing the name background to ColoreSfondoMisure.
    ''' </summary>
    Private Sub ColoreNomeBack_Click(sender As Object, e As EventArgs) Handles ColoreNomeBack.Click
        Dim Intcolor As Integer

        dlgColor.Color = nametxt.BackColor
        Dim OldDialogIsActive As Boolean = SharedVars.Extern_DialogIsActive
        SharedVars.Extern_DialogIsActive = True
        dlgColor.ShowDialog(SharedVars.CurrentForm)
        SharedVars.Extern_DialogIsActive = OldDialogIsActive
        Intcolor = GetIntColorFromNET(dlgColor.Color)

        nametxt.BackColor = GetNETColorFromInt(Intcolor)

        If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure")) <> CStr(Intcolor) Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure") = CStr(Intcolor)
            Call CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Same flow, writing the value box's foreground to ColoreTestoValori.
    ''' </summary>
    Private Sub ColoreValoreFore_Click(sender As Object, e As EventArgs) Handles ColoreValoreFore.Click
        Dim Intcolor As Integer

        dlgColor.Color = valuetxt.ForeColor
        Dim OldDialogIsActive As Boolean = SharedVars.Extern_DialogIsActive
        SharedVars.Extern_DialogIsActive = True
        dlgColor.ShowDialog(SharedVars.CurrentForm)
        SharedVars.Extern_DialogIsActive = OldDialogIsActive
        Intcolor = GetIntColorFromNET(dlgColor.Color)

        valuetxt.ForeColor = GetNETColorFromInt(Intcolor)

        If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoValori")) <> CStr(Intcolor) Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoValori") = CStr(Intcolor)
            Call CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub


    ''' <summary>
    ''' Same flow, writing the value box's background to ColoreSfondoValori.
    ''' </summary>
    Private Sub ColoreValoreBack_Click(sender As Object, e As EventArgs) Handles ColoreValoreBack.Click
        Dim Intcolor As Integer

        dlgColor.Color = valuetxt.BackColor
        Dim OldDialogIsActive As Boolean = SharedVars.Extern_DialogIsActive
        SharedVars.Extern_DialogIsActive = True
        dlgColor.ShowDialog(SharedVars.CurrentForm)
        SharedVars.Extern_DialogIsActive = OldDialogIsActive
        Intcolor = GetIntColorFromNET(dlgColor.Color)

        valuetxt.BackColor = GetNETColorFromInt(Intcolor)

        If CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoValori")) <> CStr(Intcolor) Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoValori") = CStr(Intcolor)
            Call CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

End Class
End Namespace
