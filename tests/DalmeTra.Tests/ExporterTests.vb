Imports Microsoft.Win32

''' <summary>
''' An exporter registered for the editor (HKLM ...\ECUCommClient\DalmeTra\Exporters, read when a window is made:
''' CalibC.CaricaEsportatori) is an item of the window's Export menu; choosing it hands the exporter the calibration
''' as XML (ExportCode) and waits for it.
''' </summary>
Public Class ExporterTests
    ' Kept per program (the running one: DalmeTra.exe, here the test runner).
    Private ReadOnly Exporters As String = "Software\PelreRen Srl\ECUCommClient\" & Reflection.Assembly.GetEntryAssembly().GetName().Name & "\Exporters"

    <Fact>
    Public Sub RegisteredExporterGetsTheCalibration()
        ' The exporter: a program that keeps the file it is given.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "exporter" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim program = IO.Path.Combine(folder, "keepit")
        IO.File.WriteAllText(program, "#!/bin/sh" & vbLf & "cp ""$1"" """ & folder & "/kept.xml""" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        Registry.SetValue("HKEY_LOCAL_MACHINE\" & Exporters & "\Keep", "Program", program)
        Try
            Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
                Dim item = App.State.ApplicationState.CalibrationEditors(0).exportmenu.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.Text = "keepit")
                item.PerformClick()
                Assert.Contains("<Var_Value>900</Var_Value>", IO.File.ReadAllText(IO.Path.Combine(folder, "kept.xml")))
            End Using
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(Exporters)
        End Try
    End Sub
End Class
