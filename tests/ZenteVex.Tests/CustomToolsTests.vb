''' <summary>The custom tools page as the menu opens it: a tool in the device's Tools folder is run with the device file.</summary>
<Collection("memory interface")>
Public Class CustomToolsTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    <Fact>
    Public Sub ToolOfTheDeviceIsRunWithTheDeviceFile()
        ' <device folder>\Tools\ECHO\ECHO.exe: a program that writes what it is given beside itself
        Dim folder = Path.Combine(Path.GetDirectoryName(session.FirmwareDeviceFile), "Tools", "ECHO")
        Directory.CreateDirectory(folder)
        Dim source = Path.Combine(folder, "echo.cs")
        File.WriteAllText(source, "class E { static void Main(string[] a) { System.IO.File.WriteAllText(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, ""given.txt""), a[0]); } }")
        Using compiler = Process.Start(New ProcessStartInfo("mcs", "-out:""" & Path.Combine(folder, "ECHO.exe") & """ """ & source & """") With {.UseShellExecute = False})
            compiler.WaitForExit()
        End Using

        MenuNavigation.MenuController.ClearMainPanel()
        Assert.True(MenuNavigation.MenuController.LoadMenuPage("customtoolsmenu"))
        Dim page = Global.My.MyProject.Forms.frmMDI.MainPanel.Controls.OfType(Of ZenteVex.FrmCustomTools).Single()
        Try
            ' the page comes up on the first device of the list, the firmware device
            Assert.Equal("FWECU", CStr(page.ListaDevice.SelectedRows(0).Cells("ValueColumn").Value))
            Assert.Equal({"ECHO.exe"}, page.Tools.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
            ' its run button (the page is not shown here, so the button's click is called)
            GetType(ZenteVex.FrmCustomTools).GetMethod("Comando_executeCommand_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, {page.ExecuteCommand, EventArgs.Empty})
        Finally
            MenuNavigation.MenuController.ClearMainPanel()
        End Try
        Assert.Equal(Path.GetFullPath(session.FirmwareDeviceFile), Path.GetFullPath(File.ReadAllText(Path.Combine(folder, "given.txt")).Replace("\", "/")))
    End Sub
End Class
