Imports DatabaseComparison
Imports DevComponents.DotNetBar.SuperGrid
Imports Microsoft.Win32

' The compare tool's main form as the program shows it (its start: the database manager, hosted in
' process as 006 does when no service answers, and the agent started from install/Bin), with two
' databases opened side by side the way a second instance hands them over.
Public Class CompareSession
    Implements IDisposable

    Public Const Excluded As String = "HKEY_CURRENT_USER\Software\ELVENO Technology Srl\BelnoNor"
    Private ReadOnly agentsBefore As Integer()
    Private ReadOnly dataBefore As String

    Public Sub New()
        Dim dir = Path.GetDirectoryName(GetType(CompareSession).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        Dim data = Path.Combine(Path.GetTempPath(), "xdb" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(data)
        dataBefore = LandaVik.Folders.GET_Directory_Data_ECT("")
        LandaVik.Folders.SET_Directory_Data_ECT(data)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(data, "config"))
        Dim starter As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass = Nothing
        Dim manager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = Nothing
        Assert.True(ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, True, starter, manager))
        agentsBefore = RunningAgents()
        ' Channels differ in one cell (temp's gain), Extra is only in the second database.
        For Each name In {"A", "B"}
            Dim ds As New DataSet("Db" & name)
            Dim t = ds.Tables.Add("Channels")
            t.Columns.Add("Name") : t.Columns.Add("Gain", GetType(Double))
            t.Rows.Add("rpm", 0.25) : t.Rows.Add("temp", If(name = "A", 1.0, 2.0))
            ds.Tables.Add("Units").Columns.Add("Unit")
            If name = "B" Then ds.Tables.Add("Extra").Columns.Add("V")
            ds.WriteXml(Path.Combine(data, name & ".XML"), XmlWriteMode.WriteSchema)
        Next
        Global.My.MyProject.Forms.XdbEditor.Show()
        DatabaseComparer.OpenDatabase(Path.Combine(data, "A.XML"))
        DatabaseComparer.OpenDatabase(Path.Combine(data, "B.XML"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LandaVik.Folders.SET_Directory_Data_ECT(dataBefore)
        DatabaseComparer.Remotable32AgentStarter.EndRemoting()
        For Each started In RunningAgents().Except(agentsBefore)
            Process.GetProcessById(started).Kill()
            Process.GetProcessById(started).WaitForExit()
        Next
    End Sub

    ' Under Mono the agent's process is named after the runtime: this checkout's agent is found by its command line.
    Private Shared Function RunningAgents() As Integer()
        Dim install = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(CompareSession).Assembly.Location), "..", "..", "..", "install"))
        Return Process.GetProcesses().Where(Function(p) File.Exists($"/proc/{p.Id}/cmdline") AndAlso File.ReadAllText($"/proc/{p.Id}/cmdline").Contains(install) AndAlso
                                                File.ReadAllText($"/proc/{p.Id}/cmdline").Contains("ECT32Agent.exe")).Select(Function(p) p.Id).ToArray()
    End Function
End Class

<CollectionDefinition("Compare")>
Public Class CompareCollection
    Implements ICollectionFixture(Of CompareSession)
End Class

<Collection("Compare")>
Public Class CompareTests

    ' The table list of one side: name -> Exists, Schema, Content.
    Private Shared Function Listed(side As Integer) As Dictionary(Of String, Object())
        Return DatabaseComparer.GetDbControls()(side).LIstaTabelle.PrimaryGrid.Rows.Cast(Of GridRow)().ToDictionary(
            Function(r) CStr(r.Cells("TableName").Value), Function(r) New Object() {r.Cells("Exists").Value, r.Cells("Schema").Value, r.Cells("Content").Value})
    End Function

    <Fact>
    Public Sub TwoDatabasesAreListedSideBySideWithTheirDifferences()
        Dim left = Listed(0), right = Listed(1)
        Assert.Equal({"Channels", "Extra", "Units"}, left.Keys.OrderBy(Function(k) k))
        Assert.Equal({True, True, False}, left("Channels"))
        Assert.Equal(False, left("Extra")(0))
        Assert.Equal(True, right("Extra")(0))
        Assert.Equal({True, True, True}, right("Units"))
        ' The differing cell is marked on both sides, the equal ones are not.
        For Each side In {0, 1}
            DatabaseComparer.GetDbControls()(side).EseguiCaricamentoTabella_Programmatico(0, False, True)
        Next
        DatabaseComparer.CompareTables(0, 0, True)
        Dim grid = DatabaseComparer.GetDbControls()(1).MyDataGrid
        Assert.Equal(Color.Red, grid.Rows(1).Cells("Gain").Style.BackColor)
        Assert.NotEqual(Color.Red, grid.Rows(0).Cells("Gain").Style.BackColor)
    End Sub

    <Fact>
    Public Sub FieldsExcludedFromComparisonDoNotMakeTablesDiffer()
        Registry.SetValue(CompareSession.Excluded, "ExcludedFromComparison", {"Gain"}, RegistryValueKind.MultiString)
        Try
            DatabaseComparer.RefreshTables()
            Assert.Equal({True, True, True}, Listed(0)("Channels"))
        Finally
            Registry.CurrentUser.OpenSubKey("Software\ELVENO Technology Srl\BelnoNor", True).DeleteValue("ExcludedFromComparison")
            DatabaseComparer.RefreshTables()
        End Try
        Assert.Equal({True, True, False}, Listed(0)("Channels"))
    End Sub

    <Fact>
    Public Sub ClickingAnotherTableInTheListShowsThatTable()
        Dim side = DatabaseComparer.GetDbControls()(0)
        For Each name In {"Units", "Channels"}
            Dim row = side.LIstaTabelle.PrimaryGrid.Rows.Cast(Of GridRow)().First(Function(r) CStr(r.Cells("TableName").Value) = name)
            ' A click on a row of the list makes its first cell the view's current cell (the whole row is selected).
            Dim view = CType(side.LIstaTabelle.Controls(0), DataGridView)
            view.CurrentCell = view.Rows(row.RowIndex).Cells(0)
            Assert.True(side.MyDataGrid.Columns.Contains(If(name = "Units", "Unit", "Gain")))
            Assert.False(side.MyDataGrid.Columns.Contains(If(name = "Units", "Gain", "Unit")))
        Next
    End Sub
End Class
