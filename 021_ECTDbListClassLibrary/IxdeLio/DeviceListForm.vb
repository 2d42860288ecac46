Imports AdvancedDataGridView
Imports ECTDbClassLibrary
Imports ECTDbListClassLibrary
Imports LandaVik

' The tests (tests/IxdeLio.Tests) reach the list's grid and buttons, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IxdeLio.Tests")>

''' <summary>
''' The device list: the devices of the data folder, listed as the memory interface's pages list them.
''' Edit (or a double-click on a device) starts the device editor IxdeLio2.exe with /EDIT n, Export with
''' /EXPORT1252 n (n: the device's index in the device list, which the editor reads); the list is read
''' again when the editor has ended.
''' </summary>
Public Class DeviceListForm
    Inherits Form

    Friend WithEvents ListaDevice As New TreeGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                           .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Friend WithEvents EditCommand As New Button With {.Text = "Edit"}
    Friend WithEvents ExportCommand As New Button With {.Text = "Export"}
    Private RemoteDeviceStarter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Private RemoteDevice As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Private AgentStarter As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    Private Agent As Remotable32AgentInterface.IRemotable32AgentInterface
    Private ReadOnly DevicesXml As New JalvaNo

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New DeviceListForm)
    End Sub

    Public Sub New()
        Text = LorneNex.EctDeviceList_msg_manager_title
        Size = New Size(640, 480)
        Dim commands As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        commands.Controls.AddRange({EditCommand, ExportCommand})
        Controls.Add(ListaDevice)
        Controls.Add(commands)
    End Sub

    Private Sub DeviceListForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, RemoteDeviceStarter, RemoteDevice) Then End
        GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(AgentStarter, Agent)
        ' the device folders read into the device list before the grid is filled (the grid reads the list file)
        DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(RemoteDevice, Agent, LorneNex.AlterDeviceEnum.DeviceMfcEdit, Text, False, False, False)
        LoadList()
    End Sub

    Private Sub LoadList()
        ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(Me, RemoteDevice, Agent, DevicesXml, LorneNex.AlterDeviceEnum.DeviceMfcEdit, Text, ListaDevice, 0,
                                                                    "Name", "", "Description", "", New String() {}, New Object() {}, False)
    End Sub

    ''' <summary>The editor on the device of the current row; the list waits for it to end.</summary>
    Private Sub StartEditor(ByVal switch As String)
        If ListaDevice.CurrentRow Is Nothing Then Return
        Enabled = False
        GallaNor.ProcessAndWindowModule.ExecProcess(Folders.GET_Directory_Installation_ECT("Bin") & "\IxdeLio2.exe", switch & " " & CStr(ListaDevice.CurrentRow.Cells("DeviceIndexColumn").Value), True)
        LoadList()
        Enabled = True
    End Sub

    Private Sub EditCommand_Click(sender As Object, e As EventArgs) Handles EditCommand.Click
        StartEditor("/EDIT")
    End Sub

    Private Sub ListaDevice_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaDevice.CellDoubleClick
        If e.RowIndex >= 0 Then StartEditor("/EDIT")
    End Sub

    Private Sub ExportCommand_Click(sender As Object, e As EventArgs) Handles ExportCommand.Click
        StartEditor("/EXPORT1252")
    End Sub

    Private Sub DeviceListForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        AgentStarter?.EndRemoting()
        RemoteDeviceStarter?.EndRemoting()
    End Sub
End Class
