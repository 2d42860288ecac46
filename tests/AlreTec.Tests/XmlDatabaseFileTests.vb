' Tests XMLClass writing device databases to disk and reading them back. Each test gets a fresh
' file path from NewDatabaseFile and a small Channels dataset from DeviceDataset, writes it, then
' reads it with the same ByRef flag and signature variables. NewDatabaseFile has to run before any
' XMLClass call, because it writes the install path to the registry first. The three tests cover
' the appended CRC comment, password encryption, and a False result for a missing or non-XML file.
Imports System.Data
Imports System.Text
Imports AlreTec
Imports Microsoft.Win32

Public Class XmlDatabaseFileTests

    ' Protected files take their key from the data folder, which is the install folder the registry names.
    Friend Shared Function NewDatabaseFile() As String
        ' Starts at the test assembly's folder and climbs one parent per pass until a folder
        ' holding install/Templates appears; the loop has no other stop, so the tests must run
        ' inside a tree that has one.
        Dim dir = Path.GetDirectoryName(GetType(XmlDatabaseFileTests).Assembly.Location)
        While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
            ' TrimEnd drops a trailing slash so GetDirectoryName moves to the real parent instead
            ' of returning the same folder.
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        ' Writes under HKEY_LOCAL_MACHINE, so the test process needs write access to that key.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
        ' A GUID in N format (32 hex digits, no dashes) gives every call its own folder, so tests
        ' never share a file; the folder is left in place.
        Dim folder = Path.Combine(Path.GetTempPath(), "at" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Only a path is returned; the file does not exist until the first write creates it.
        Return Path.Combine(folder, "DEVICE1.XML")
    End Function

    ''' <summary>
    ''' One RPM row with a number and one Note row whose Value is DBNull, so the reader's filling of
    ''' empty number cells can be checked.
    ''' </summary>
    Friend Shared Function DeviceDataset(ByVal rpm As Double) As DataSet
        Dim ds As New DataSet("Device")
        With ds.Tables.Add("Channels")
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Value", GetType(Double))
            .Rows.Add("RPM", rpm)
            .Rows.Add("Note", DBNull.Value)
        End With
        Return ds
    End Function

    <Fact>
    Public Sub PlainFileIsWrittenWithSignatureAndReadBack()
        Dim file = NewDatabaseFile()
        Dim x As New XMLClass
        Dim locked, enc, pwd, sigExists, sigOk As Boolean
        Dim sig As String = ""
        Dim ds As DataSet = Nothing
        ' Protection flag False and an empty password: the write leaves the file readable and
        ' returns in sig the checksum it appended.
        Assert.True(x.Write_DATABASE_AS_XML_TO_FILESYSTEM(file, DeviceDataset(1500), False, "", locked, sig, enc, pwd))
        ' The text must end with CRLF and a comment holding that same sig, so a sig of 1A2B ends
        ' the file with <!--CRC[0x1A2B]-->.
        Assert.EndsWith(vbCrLf & "<!--CRC[0x" & sig & "]-->", IO.File.ReadAllText(file))
        Assert.True(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, False, "", ds, locked, sigExists, sigOk, sig, enc, pwd))
        Assert.True(sigExists And sigOk)
        Assert.False(enc Or pwd Or locked)
        Assert.Equal(1500.0, CDbl(ds.Tables("Channels").Rows(0)("Value")))
        ' the formal field check fills the empty number cell
        Assert.Equal(0.0, CDbl(ds.Tables("Channels").Rows(1)("Value")))
        ' a changed byte breaks the signature, the data still loads
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(">1500<", ">1600<"))
        ' Changing 1500 to 1600 keeps the XML well formed but breaks the stored CRC: the read
        ' still returns True, with sigExists True and sigOk False.
        Assert.True(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, False, "", ds, locked, sigExists, sigOk, sig, enc, pwd))
        Assert.True(sigExists)
        Assert.False(sigOk)
    End Sub

    <Fact>
    Public Sub PasswordProtectedFileIsEncryptedAndOpensOnlyWithItsPassword()
        Dim file = NewDatabaseFile()
        Dim x As New XMLClass
        Dim locked, enc, pwd, sigExists, sigOk As Boolean
        Dim sig As String = ""
        Dim ds As DataSet = Nothing
        ' Protection flag True with a password makes the written bytes encrypted, so the ASCII
        ' view of the file no longer contains the channel name.
        Assert.True(x.Write_DATABASE_AS_XML_TO_FILESYSTEM(file, DeviceDataset(900), True, "secret", locked, sig, enc, pwd))
        Assert.True(enc And pwd)
        Assert.DoesNotContain("RPM", Encoding.ASCII.GetString(IO.File.ReadAllBytes(file)))
        ' Even without a password this read succeeds, and it reports the file as encrypted and
        ' password protected.
        Assert.True(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, False, "", ds, locked, sigExists, sigOk, sig, enc, pwd))
        Assert.True(enc And pwd And sigOk)
        Assert.Equal(900.0, CDbl(ds.Tables("Channels").Rows(0)("Value")))
        ' A wrong password makes the read return False.
        Assert.False(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, True, "wrong", ds, locked, sigExists, sigOk, sig, enc, pwd))
        Assert.True(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, True, "secret", ds, locked, sigExists, sigOk, sig, enc, pwd))
        Assert.False(enc Or pwd)
    End Sub

    <Fact>
    Public Sub GeneralXmlDatabaseRoundTripsAndRefusesWhatIsNotXml()
        Dim file = NewDatabaseFile()
        Dim x As New XMLClass
        Dim locked, enc, pwd, sigExists, sigOk As Boolean
        Dim sig As String = ""
        Dim ds As DataSet = Nothing
        ' The general writer takes the dataset before the path, the reverse order of the database
        ' writer.
        Assert.True(x.MyWrite_GENERAL_AS_XML_TO_FILESYSTEM(DeviceDataset(3), file, locked, 1252))
        Assert.True(x.MyRead_GENERAL_AS_XML_FROM_FILESYSTEM(file, ds, locked, enc, pwd))
        Assert.Equal(3.0, CDbl(ds.Tables("Channels").Rows(0)("Value")))
        ' A path that does not exist gives False rather than an exception.
        Assert.False(x.MyRead_GENERAL_AS_XML_FROM_FILESYSTEM(file & ".missing", ds, locked, enc, pwd))
        IO.File.WriteAllText(file, "not a database")
        ' Text that is not XML is refused by the database reader as well.
        Assert.False(x.Read_DATABASE_AS_XML_FROM_FILESYSTEM(file, False, "", ds, locked, sigExists, sigOk, sig, enc, pwd))
    End Sub

End Class
