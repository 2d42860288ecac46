Imports ECTDbClassLibrary
Imports LandaVik

' IxdeLio2.exe /EDIT n as the device list starts it: the device n is checked before the editor opens,
' and a device that cannot be edited ends the program with its code.
<Collection("Device editor")>
Public Class OpenForEditTests

    Private Shared Function Run(args As String) As Integer
        Dim exe = Path.Combine(EditorSession.Install(), "Bin", "IxdeLio2.exe")
        Using p = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {args}") With {.UseShellExecute = False})
            Assert.True(p.WaitForExit(90000))
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub MissingDeviceOrOneThatIsNoDeviceEndsWithItsCode()
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\PelreRen Srl\ECUCommServer")
            key.SetValue("Class", "ECServer")
            key.Flush()
        End Using
        ' the install folder EditorSession names, written out for the program started
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\PelreRen Srl\ECUCommClient\ECTSettings")
            key.Flush()
        End Using
        EditorSession.OpenEngine()
        Dim sv = IxdeLio.Generico.SharedVars
        Dim engine = sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE")
        ' no device at that index: it does not load
        Assert.Equal(CInt(IxdeLioExitCode.UnableToLoadDevice), Run("/EDIT " & (engine + 1)))
        ' the device's database replaced by one that holds no device
        Dim notes As New DataSet("ENGINE")
        notes.Tables.Add("Notes").Columns.Add("Text")
        notes.Tables("Notes").Rows.Add("not a device")
        Dim locked, encrypted, protectedDb As Boolean
        Assert.True(sv.MyRemotableDatabaseManagementInterfaceObj.Remotable_Write_DATABASE_MACRO(Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.XML"), LorneNex.DatabaseTypeEnum.Device, notes, "ENGINE", False, False, False, "", locked, encrypted, protectedDb))
        sv.MyRemotableDatabaseManagementInterfaceObj.ClearDatasetDictionary()
        Assert.Equal(CInt(IxdeLioExitCode.TheDatabaseIsNotADevice), Run("/EDIT " & engine))
    End Sub
End Class
