Namespace DisplayWorkspace
Partial Module DisplayWorkspaceModule
    ''' <summary>
    ''' Redraws every loaded display window and the main window, after the main window changed
    ''' size or state, or a window layout was reloaded.
    ''' </summary>
    Public Sub RedrawWorkspace()
        If AppState.DisplayState.FormStates Is Nothing Then Return
        For i As Integer = 0 To UBound(AppState.DisplayState.FormStates)
            If AppState.DisplayState.FormStates(i).Loaded AndAlso AppState.DisplayState.DisplayForms(i) IsNot Nothing AndAlso AppState.DisplayState.DisplayForms(i).ContentPanel IsNot Nothing Then
                AppState.DisplayState.DisplayForms(i).ContentPanel.Refresh()
            End If
        Next
        If App.Devices.MdiController.MdiForm IsNot Nothing Then App.Devices.MdiController.MdiForm.Refresh()
    End Sub

    ''' <summary>
    ''' After the main window was resized or moved, the windows docked in the fixed area lay
    ''' themselves out again to the new client size; then all is redrawn.
    ''' </summary>
    Public Sub ApplyAllFormSizing()
        If AppState.DisplayState.FormStates Is Nothing Then Return
        For i As Integer = 0 To UBound(AppState.DisplayState.FormStates)
            If AppState.DisplayState.FormStates(i).Loaded AndAlso AppState.DisplayState.DisplayForms(i) IsNot Nothing AndAlso AppState.DisplayState.DisplayForms(i).ContentPanel IsNot Nothing Then
                AppState.DisplayState.DisplayForms(i).ContentPanel.PerformLayout()
            End If
        Next
        RedrawWorkspace()
    End Sub

    ''' <summary>Hides the main window's wait bar ("pazienza") once the start-up work is done.</summary>
    Public Sub HideProgressDialog()
        If App.Devices.MdiController.MdiForm IsNot Nothing Then App.Devices.MdiController.MdiForm.pazienza.Visible = False
    End Sub
End Module
End Namespace
