' CompileElf builds data/engine.c with gcc into a device's ELF folder, then turns nm's listing
' into a map from symbol name to address; Run starts each tool, captures its output and fails the
' test on a nonzero exit code. The test writes a device whose ELFData row names that ELF and an
' identification string, compiles the ELF, opens the device and runs SimpleDatabaseValidation on
' it. It then compares the channel rows with the nm addresses and checks the description taken
' from the identification string. Finally it reopens the device to check that the corrected
' address was stored.
Imports System.Data
Imports ECTDbClassLibrary
Imports LandaVik

' A device bound to an ELF built from data/engine.c with gcc -g, validated in process (011).
<Collection("Device database")>
Public Class ElfValidationTests

    ''' <summary>Compiles data/engine.c into the device's ELF folder as name.ELF and returns the symbol
    ''' addresses nm reports.</summary>
    Friend Shared Function CompileElf(ByVal deviceFolder As String, ByVal name As String) As Dictionary(Of String, Long)
        Dim elfFolder = Path.Combine(deviceFolder, "ELF")
        Directory.CreateDirectory(elfFolder)
        ' The file name must match the ELFName set in the device's ELFData row, which the test
        ' sets to ENGINE_FW.
        Dim elf = Path.Combine(elfFolder, name & ".ELF")
        Dim source = Path.Combine(Path.GetDirectoryName(GetType(ElfValidationTests).Assembly.Location), "data", "engine.c")
        ' -no-pie links at fixed addresses, so the addresses nm prints are the ones the channels
        ' are expected to receive, and -O0 keeps the variables in the image.
        Run("gcc", "-g -gdwarf-3 -O0 -no-pie -o """ & elf & """ """ & source & """")
        Dim symbols As New Dictionary(Of String, Long)
        For Each line In Run("nm", """" & elf & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts = line.Split(" "c)
            ' Only lines with exactly three space-separated fields are kept: for example
            ' "0000000000404028 B rpm" maps rpm to &H404028. Undefined symbols, whose address
            ' column is blank padding, split into more parts and are skipped. A repeated name
            ' keeps the last address.
            If parts.Length = 3 Then symbols(parts(2)) = Convert.ToInt64(parts(0), 16)
        Next
        Return symbols
    End Function

    Private Shared Function Run(ByVal program As String, ByVal args As String) As String
        ' RedirectStandardOutput requires UseShellExecute to be False.
        Using p = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to the end before WaitForExit, so the child cannot block on a
            ' full output pipe.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return output
        End Using
    End Function

    <Fact>
    Public Sub ChannelsTakeAddressSizeAndSignFromTheElfAndTheDeviceIsSaved()
        Dim sv = DeviceDatabaseTests.NewSession()
        Dim ds = DeviceDatabaseTests.OldLayoutDevice()
        ds.Tables("ELFData").Rows(0)("ELFName") = "ENGINE_FW"
        ds.Tables("ELFData").Rows(0)("ELFIDStringName") = "ecu_id[0]"
        ds.Tables("ELFData").Rows(0)("ELFIDStringSize") = "8"
        DeviceDatabaseTests.WriteDevice(sv, "ENGINE", ds)
        Dim symbols = CompileElf(Path.Combine(Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV"), "ENGINE_FW")
        Dim device = DeviceDatabaseTests.OpenDevice(sv, "ENGINE")
        Dim elfo As ElfClass = Nothing
        Dim refresh As Boolean
        Assert.True(ECTDeviceValidationModule.SimpleDatabaseValidation(sv, device, elfo, False, True, refresh))
        Assert.True(device.ElfOriented)
        Dim rpm = device.DeviceDataSet.Tables("Channels").Rows(0)
        ' The Address column holds a string, so it is parsed before being compared with nm's
        ' address for rpm.
        Assert.Equal(symbols("rpm"), CLng(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(rpm("Address")))))
        Assert.Equal(2, CInt(rpm("NByte")))
        Assert.True(CBool(rpm("Validated")))
        Assert.True(device.ChannelsValidationResult)
        Dim coolant = device.DeviceDataSet.Tables("Channels").Rows(1)
        Assert.True(CBool(coolant("Signed")))
        ' the identification string found in the ELF becomes the description of the device
        Assert.Equal("ENG-1.0", device.DeviceDataSet.Tables("ELFData").Rows(0)("ELFIDStringValue"))
        Assert.Equal("ENG-1.0", sv.JalvaNoObj.GetDevice_Description(device.IndiceDevice))
        ' without user interaction the corrected database is saved
        DeviceSession.Server.ClearDatasetDictionary()
        Dim saved = DeviceDatabaseTests.OpenDevice(sv, "ENGINE")
        ' The reopened device must carry the same address that validation wrote during the first
        ' open.
        Assert.Equal(CStr(rpm("Address")), CStr(saved.DeviceDataSet.Tables("Channels").Rows(0)("Address")))
    End Sub

End Class
