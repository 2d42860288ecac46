' A user control that edits rows of a device database table through a DataGridView, where each
' row's Type, ID and Value columns decide how it is handled. Double-clicking a CHANNEL row on an
' ElfOriented device opens CalibrationImporter.SelectUsedSymbol and writes the chosen text into
' the Value cell. That write raises CellValueChanged, which colours the cell by a validity check
' and copies the value into the DeviceDataSet table named by DatabaseTableName. Both handlers do
' nothing until the device database is open and checked.
Imports System.Text.RegularExpressions
Imports ECTDbClassLibrary
Imports GallaNor.CommonModuleAC
Imports AlreTec
Imports LandaVik
Imports DeviceContext
Imports DeviceCalibration

Namespace IxdeLio
Public Class SpecialFunctionControl

    ''' <summary>
    ''' Must name an existing table in ActiveDevice.CurrentDevice.DeviceDataSet before the first
    ''' cell edit, since every write goes to that table.
    ''' </summary>
    Public DatabaseTableName As String


    Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    Public Sub UpdateEvents()

    End Sub

    Private Sub Basic2_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SpecialFunctionDataGrid.CellDoubleClick
        If Not ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        ' Header cells report RowIndex -1, which has no row to read.
        If e.RowIndex < 0 Then Exit Sub
        Dim SenderDataGrid As DataGridView
        Dim SenderDataRow As DataGridViewRow
        Dim SenderDataCell As DataGridViewCell
        SenderDataGrid = DirectCast(sender, DataGridView)

        SenderDataRow = SenderDataGrid.Rows(e.RowIndex)
        SenderDataCell = SenderDataRow.Cells(e.ColumnIndex)
        Dim ctrlName As String
        ' A null or DBNull Type converts to an empty string, which falls into Case Else and is
        ' ignored here.
        ctrlName = Convert.ToString(SenderDataRow.Cells("Type").Value)

        Select Case ctrlName
            Case "CHANNEL"
                If ActiveDevice.CurrentDevice.ElfOriented Then
                    Dim Channel As Integer
                    Dim Value As String
                    Channel = Convert.ToInt32(SenderDataRow.Cells("ID").Value)
                    Value = Convert.ToString(SenderDataRow.Cells("Value").Value)
                    Dim BinaryOutput As String
                    ' The current cell text is passed as the starting selection. Assigning the
                    ' result below raises CellValueChanged, which then stores it in the DataSet.
                    BinaryOutput = CalibrationImporter.SelectUsedSymbol(Me, Value, True, False)

                    SenderDataRow.Cells("Value").Value = BinaryOutput
                End If

            Case Else
        End Select
    End Sub
    Private Sub Basic2_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SpecialFunctionDataGrid.CellValueChanged
        If Not ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        Dim Channel As Integer
        If e.RowIndex < 0 Then Exit Sub
        Dim SenderDataGrid As DataGridView
        Dim SenderDataRow As DataGridViewRow
        Dim SenderDataCell As DataGridViewCell
        SenderDataGrid = DirectCast(sender, DataGridView)
        SenderDataRow = SenderDataGrid.Rows(e.RowIndex)
        SenderDataCell = SenderDataRow.Cells(e.ColumnIndex)
        Dim ctrlName As String
        Dim Value As String
        Dim ValueNumericFormat As String
        ctrlName = Convert.ToString(SenderDataRow.Cells("Type").Value)

        Select Case ctrlName
            Case "CHANNEL"
                If ActiveDevice.CurrentDevice.ElfOriented Then
                    Channel = Convert.ToInt32(SenderDataRow.Cells("ID").Value)
                    Value = Convert.ToString(SenderDataRow.Cells("Value").Value)
                    ' A red cell only marks the value as rejected by IndirizzoLegale; the value is
                    ' still written to the table below.
                    If ActiveDevice.CurrentDevice.IndirizzoLegale(Value) Then
                        SenderDataRow.Cells("Value").Style.BackColor = Color.White
                    Else
                        SenderDataRow.Cells("Value").Style.BackColor = Color.Red
                    End If
                    ' ID is used as a row position, not a key lookup, so ID 3 updates the fourth
                    ' row. Comparing as strings skips the change flag and refresh when the text is
                    ' unchanged.
                    If Convert.ToString(ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value")) <> Value Then
                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value") = Value
                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        CalibrationImporter.UpdateChangeFlagAndRefresh()
                    End If
                Else
                    ' Channels on devices that are not ElfOriented are stored without any validity
                    ' check or colouring.
                    Channel = Convert.ToInt32(SenderDataRow.Cells("ID").Value)
                    Value = Convert.ToString(SenderDataRow.Cells("Value").Value)
                    If Convert.ToString(ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value")) <> Value Then
                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value") = Value
                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        CalibrationImporter.UpdateChangeFlagAndRefresh()
                    End If

                End If
            Case Else
                Channel = Convert.ToInt32(SenderDataRow.Cells("ID").Value)
                Value = Convert.ToString(SenderDataRow.Cells("Value").Value)
                ' Format holds a regular expression pattern, and an empty Format skips validation.
                ValueNumericFormat = Convert.ToString(SenderDataRow.Cells("Format").Value)
                If ValueNumericFormat <> "" Then
                    Try
                        ' An invalid pattern throws here; it is logged and the cell colour stays
                        ' as it was. The value is still stored below.
                        Dim rex As Regex = New Regex(ValueNumericFormat)

                        ' IsMatch is not anchored, so a pattern like \d+ also accepts "a1" unless
                        ' it includes ^ and $.
                        If Not rex.IsMatch(Value) Then SenderDataRow.Cells("Value").Style.BackColor = Color.Red Else SenderDataRow.Cells("Value").Style.BackColor = Color.White
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                    End Try
                End If
                ' Every other row type is stored the same way, whatever colour the check gave it.
                If Convert.ToString(ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value")) <> Value Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables(DatabaseTableName).Rows(Channel)("Value") = Value
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
        End Select
    End Sub

    Private Sub Basic2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles SpecialFunctionDataGrid.CellContentClick
    End Sub

End Class
End Namespace
