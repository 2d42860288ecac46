' Edits a device's report structure text. Each edit, while the device database is open and
' checked, is stored in the DeviceInformation table, marks the device as changed and re-renders
' the preview and operations list. The refresh button only re-renders.
Namespace IxdeLio
Public Class InfoControl
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)

    End Sub

    Private Sub InfoControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
    End Sub

    Private Sub Report_TextChanged(sender As Object, e As EventArgs) Handles Report.TextChanged
        ' With no open, checked database, edits are neither stored nor previewed.
        If DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then
            ' Needs at least one DeviceInformation row, or Rows(0) fails.
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("DeviceInformation").Rows(0)("ReportStructure") = Report.Text
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            EcuDeviceSync.DeviceChannelSync.FormatChannelValues(Report.Text, Preview, OperationsList)
        End If
    End Sub

    Private Sub RefreshValue_Click(sender As Object, e As EventArgs) Handles RefreshValue.Click
        ' Renders even when the database is not open.
        EcuDeviceSync.DeviceChannelSync.FormatChannelValues(Report.Text, Preview, OperationsList)
    End Sub

    Private Sub Preview_TextChanged(sender As Object, e As EventArgs) Handles Preview.TextChanged

    End Sub
End Class
End Namespace
