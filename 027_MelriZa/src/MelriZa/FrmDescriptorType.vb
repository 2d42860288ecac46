' A modal dialog lists the ID of every CalibrationTypes row whose Category equals Categoria and
' hands the chosen ID back to the caller. The caller must set MyDb and Categoria before showing
' it, because the list is filled only in the Load handler. Whichever way the dialog ends with OK,
' the FormClosing handler copies the selection into DescriptorName.
Imports System.Windows.Forms

Namespace MelriZa
''' <summary>
''' The choice of a calibration descriptor: the IDs of the CalibrationTypes rows of one category in
''' MyDb; OK (or a double click) returns the selected one in DescriptorName. The title names the
''' display and the chart; the group shows the device.
''' </summary>
Public Class FrmDescriptorType
    Inherits Form

    Public DescriptorName As String = ""
    Public DeviceName As String = ""
    Public MyDb As DataSet
    Public Categoria As LandaVik.LorneNex.SoftwareCategory
    Public ReadOnly DefaultCommDevice As Integer

    Public ReadOnly DeviceGroup As New GroupBox With {.Dock = DockStyle.Fill}
    Private ReadOnly DescList As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private ReadOnly Cancel_Button As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New(ByVal title As String, ByVal defaultCommDevice As Integer)
        Me.Text = title
        Me.DefaultCommDevice = defaultCommDevice
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Drawing.Size(320, 260)
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.Add(OK_Button)
        buttons.Controls.Add(Cancel_Button)
        DeviceGroup.Controls.Add(DescList)
        Controls.Add(DeviceGroup)
        Controls.Add(buttons)
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        ' Setting DialogResult on a modal form closes it, which then runs OnClosing.
        AddHandler DescList.DoubleClick, Sub() If DescList.SelectedIndex >= 0 Then DialogResult = DialogResult.OK
        AddHandler Me.Load, AddressOf OnLoad
        AddHandler Me.FormClosing, AddressOf OnClosing
    End Sub

    Private Overloads Sub OnLoad(ByVal sender As Object, ByVal e As EventArgs)
        If MyDb IsNot Nothing AndAlso MyDb.Tables.Contains("CalibrationTypes") Then
            ' Categoria is converted to its integer value for the filter, so category 3 gives the
            ' expression "Category = 3".
            For Each r As DataRow In MyDb.Tables("CalibrationTypes").Select("Category = " & CInt(Categoria))
                DescList.Items.Add(CStr(r("ID")))
            Next
        End If
        ' Preselecting the first row lets OK or Enter accept at once, while an empty list leaves
        ' OK disabled.
        If DescList.Items.Count > 0 Then DescList.SelectedIndex = 0
        OK_Button.Enabled = DescList.Items.Count > 0
    End Sub

    Private Overloads Sub OnClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If DialogResult = DialogResult.OK Then
            ' An OK result without a selection is turned into Cancel, so DescriptorName keeps its
            ' previous value.
            If DescList.SelectedIndex < 0 Then
                DialogResult = DialogResult.Cancel
            Else
                DescriptorName = CStr(DescList.SelectedItem)
            End If
        End If
    End Sub
End Class
End Namespace
