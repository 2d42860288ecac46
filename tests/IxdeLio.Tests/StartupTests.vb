Imports Microsoft.Win32

' The editor's start as the device list launches it (IxdeLio2.exe /EDIT n or /EXPORT1252 n).
Public Class StartupTests

    <Fact>
    Public Sub StartWithoutADeviceIndexEndsWithCode21()
        ' the communication server is installed (its class is registered); Mono writes the key out on Flush
        Using key = Registry.LocalMachine.CreateSubKey("Software\PelreRen Srl\ECUCommServer")
            key.SetValue("Class", "ECServer")
            key.Flush()
        End Using
        Dim exe = Path.Combine(EditorSession.Install(), "Bin", "IxdeLio2.exe")
        For Each args In {"", "/EDIT", "/EDIT x"}
            Using p = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {args}") With {.UseShellExecute = False})
                Assert.True(p.WaitForExit(60000))
                Assert.Equal(21, p.ExitCode)
            End Using
        Next
    End Sub
End Class
