Imports LandaVik
Imports MemoryInterfaceIO

''' <summary>The workspace hand-over with the main menu: the window and page exported, imported back, the files cleared.</summary>
<Collection("memory interface")>
Public Class WorkspaceTests

    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    <Fact>
    Public Sub ExportedWindowIsImportedBackAndTheFilesCleared()
        Dim dir = Folders.GetWorkspaceDirectory("")
        Directory.CreateDirectory(dir)
        Dim exported = Path.Combine(dir, "~Export_MemoryInterface")
        Dim imported = Path.Combine(dir, "~Import_MemoryInterface")
        Dim form = Global.My.MyProject.Forms.frmMDI
        form.Show()
        form.WindowState = FormWindowState.Normal
        form.SetBounds(100, 50, 700, 500)
        Application.DoEvents()

        WorkspaceTransfer.ExportPage("memoryuploadmenu")
        Dim ds As New DataSet
        ds.ReadXml(exported)
        Assert.Equal("memoryuploadmenu", ds.Tables("MemoryInterfaceContents").Rows(0)("Page"))

        ' the main menu hands the workspace back as the import file
        File.Copy(exported, imported, True)
        form.SetBounds(0, 0, 300, 200)
        WorkspaceTransfer.ImportWindowState()
        Assert.Equal(New Drawing.Rectangle(100, 50, 700, 500), form.Bounds)

        WorkspaceTransfer.ClearTransferFiles()
        Assert.False(File.Exists(exported))
        Assert.False(File.Exists(imported))
    End Sub
End Class
