' Round-trips package files through PackageBuilder. Seeded images are written to temporary files
' and built into a PACK.HDP beside the first image. The package is then extracted to the temp
' folder and compared by title, file name and content. Refusals are checked by arming
' ReceiveTests.NextMessage before extraction and comparing the box text with the active language's
' entry for the expected message.
Imports PackageArchive

''' <summary>HDP packages: the files of the package list built into one package and extracted again.</summary>
<Collection("memory interface")>
Public Class PackageTests

    ' the session loads the messages the refusals show (without them no box shows and a driver is left waiting)
    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    ''' <summary>
    ''' Each call makes its own directory, named by a GUID in "N" form (32 hex digits), so equal
    ''' file names from different calls never overwrite each other.
    ''' </summary>
    Private Shared Function TempFile(name As String, content() As Byte) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "hdp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim f = Path.Combine(dir, name)
        File.WriteAllBytes(f, content)
        Return f
    End Function

    ''' <summary>
    ''' Seeds 7 and 8 give the same 300-byte and 41-byte images on every run, and these are handed
    ''' back ByRef for comparison. The two images sit in separate directories, and the package goes
    ''' beside the first.
    ''' </summary>
    Private Shared Function Build(ByRef first() As Byte, ByRef second() As Byte, Optional firstName As String = "MAIN", Optional firstTitle As String = "ECU_A") As String
        first = New Byte(299) {} : second = New Byte(40) {}
        Call New Random(7).NextBytes(first)
        Call New Random(8).NextBytes(second)
        Dim images = {TempFile(firstName & ".HDR", first), TempFile("SETUP.HDR", second)}
        Dim titles = {firstTitle, "ECU_B"}
        Dim package = Path.Combine(Path.GetDirectoryName(images(0)), "PACK.HDP")
        PackageBuilder.BuildPackage(titles, images, package)
        Return package
    End Function

    <Fact>
    Public Sub BuiltPackageExtractsToTheSameFiles()
        Dim first() As Byte = Nothing, second() As Byte = Nothing
        Dim package = Build(first, second)
        Dim titles() As String = Nothing, files() As String = Nothing
        Assert.True(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal({"ECU_A", "ECU_B"}, titles)
        ' Backslashes become slashes first so that Path.GetFileName strips the folder on Linux
        ' too, where it splits only on "/".
        Assert.Equal({"MAIN.HDR", "SETUP.HDR"}, files.Select(Function(f) Path.GetFileName(f.Replace("\", "/"))).ToArray())
        Assert.Equal(first, File.ReadAllBytes(files(0)))
        Assert.Equal(second, File.ReadAllBytes(files(1)))
    End Sub

    <Fact>
    Public Sub NamesAndPathsOfTheFullEntryLengthStayApart()
        Dim first() As Byte = Nothing, second() As Byte = Nothing
        ' A 124-character name plus ".HDR" makes 128 characters, the same as the 128-character
        ' title, and neither may run into the other or into the second entry.
        Dim package = Build(first, second, New String("M"c, 124), New String("A"c, 128))
        Dim titles() As String = Nothing, files() As String = Nothing
        Assert.True(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal({New String("A"c, 128), "ECU_B"}, titles)
        Assert.Equal({New String("M"c, 124) & ".HDR", "SETUP.HDR"}, files.Select(Function(f) Path.GetFileName(f.Replace("\", "/"))).ToArray())
    End Sub

    <Fact>
    Public Sub NamesAndPathsWithAccentsKeepTheirPlaces()
        Dim first() As Byte = Nothing, second() As Byte = Nothing
        Dim package = Build(first, second, "M" & ChrW(&HC2) & "IN", ChrW(&HC9) & "CU_A")
        Dim titles() As String = Nothing, files() As String = Nothing
        Assert.True(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal({ChrW(&HC9) & "CU_A", "ECU_B"}, titles)
        Assert.Equal({"M" & ChrW(&HC2) & "IN.HDR", "SETUP.HDR"}, files.Select(Function(f) Path.GetFileName(f.Replace("\", "/"))).ToArray())
        Assert.Equal(second, File.ReadAllBytes(files(1)))
    End Sub

    <Fact>
    Public Sub PackageOfMoreThanEightMegabytesBuildsAndExtracts()
        ' 9,000,000 bytes is past 8 MiB (8,388,608 bytes).
        Dim big = Enumerable.Repeat(CByte(&HFF), 9000000).ToArray()
        Dim image = TempFile("BIG.HDR", big)
        Dim package = Path.Combine(Path.GetDirectoryName(image), "PACK.HDP")
        PackageBuilder.BuildPackage({"ECU_A"}, {image}, package)
        ' the stored checksum is the low 16 bits of the sum of the bytes before it
        Dim bytes = File.ReadAllBytes(package), sum As Long = 0
        ' Every byte but the last two is summed; 9,000,000 × 255 = 2,295,000,000, which exceeds
        ' Integer's 2,147,483,647, so the sum is a Long.
        For i = 0 To bytes.Length - 3 : sum += bytes(i) : Next
        Assert.Equal(CUShort(sum And &HFFFF), BitConverter.ToUInt16(bytes, bytes.Length - 2))
        Dim titles() As String = Nothing, files() As String = Nothing
        Assert.True(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal(big, File.ReadAllBytes(files(0)))
    End Sub

    <Fact>
    Public Sub DamagedOrTruncatedPackageIsRefused()
        Dim first() As Byte = Nothing, second() As Byte = Nothing
        Dim package = Build(first, second)
        Dim bytes = File.ReadAllBytes(package)
        Dim titles() As String = Nothing, files() As String = Nothing

        ' one image byte changed: the checksum no longer matches (message 172)
        bytes(bytes.Length - 10) = CByte(bytes(bytes.Length - 10) Xor &HFF)
        File.WriteAllBytes(package, bytes)
        ' The handler is armed before ExtractPackage so that the refusal box is answered while the
        ' call runs; shown() reads its text afterwards.
        Dim shown = ReceiveTests.NextMessage()
        Assert.False(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal(Message(172), shown())

        ' one byte short: the length the index gives is not the file's (message 171)
        File.WriteAllBytes(package, bytes.Take(bytes.Length - 1).ToArray())
        ' The truncated copy still carries the damaged byte, yet message 171 rather than 172 is
        ' expected, so the length is checked before the checksum.
        shown = ReceiveTests.NextMessage()
        Assert.False(PackageBuilder.ExtractPackage(Nothing, package, titles, files, Path.GetTempPath()))
        Assert.Equal(Message(171), shown())
    End Sub

    Private Shared Function Message(id As Integer) As String
        ' Takes row "MSG<id>" of the MsgBox table, in the column named by the current language
        ' code, so expected texts follow the session's language; an unknown id throws on the (0)
        ' index.
        Return CStr(MenuData.MenuItems.MainMenuData.Tables("MsgBox").Select("ID='MSG" & id & "'")(0)(AppSession.DeviceSetupModule.LanguageCode))
    End Function
End Class
