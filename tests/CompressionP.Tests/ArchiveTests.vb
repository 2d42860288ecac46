' Tests CompressionP archives by packing a data folder and extracting it into another folder.
' DataFolder gives each test an empty folder under the temp path. The first test exports through
' CompressionForm.CaricaDati with mode 0 and imports with mode 1. The second drives ZipFile
' directly. The third uses DotNetZip (Ionic.Zip) to build a password-protected zip and a plain
' zip, and expects only the protected one to be extracted.
Imports CompressionP

''' <summary>Profile archives as the main menu makes and opens them through CompressionForm.</summary>
Public Class ArchiveTests

    ''' <summary>A fresh data folder; paths below it are written the code's way, with backslashes (MONO_IOMAP maps them).</summary>
    Private Shared Function DataFolder(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "CompressionPTests", name)
        ' An existing folder is wiped so that files left by an earlier run cannot make a test
        ' pass; the names are fixed, so each test must use its own name.
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub ExportedProfileIsExtractedUnderAnotherDataFolder()
        Dim source = DataFolder("source")
        ' The root marker sits beside files one and two folders down, so the archive has to keep
        ' relative paths.
        Dim files As New List(Of String) From {source & "\MAINDIR.TMP", source & "\USER\P.USR\P.PDBX", source & "\DEVICE\ECU.WDB"}
        Directory.CreateDirectory(source & "\USER\P.USR")
        Directory.CreateDirectory(source & "\DEVICE")
        ' The marker at the root is empty, as the main menu makes it.
        For Each f In files
            ' Backslashes are turned into slashes so that GetFileName finds the last segment:
            ' ...\USER\P.USR\P.PDBX gives P.PDBX, the text the import is later checked for.
            File.WriteAllText(f, If(f.EndsWith("MAINDIR.TMP"), "", "content of " & Path.GetFileName(f.Replace("\", "/"))))
        Next
        Dim archive = Path.Combine(DataFolder("out"), "P.XIP")
        Dim reported As String = Nothing
        Dim export As New CompressionForm(Nothing)
        ' Only the first argument is kept; the export is expected to report the folder that holds
        ' the archive.
        AddHandler export.RegistraPercorsoFileAggiuntivi, Sub(folder, extra) reported = folder
        export.CaricaDati(0, source, Nothing, "L1", files, False, archive, "", "", True, True)
        Assert.Equal(Path.GetDirectoryName(archive), reported)

        Dim target = DataFolder("target")
        Dim import As New CompressionForm(Nothing)
        ' The import gets an empty file list and omits both optional strings, then recreates the
        ' files under target at their relative paths.
        import.CaricaDati(1, target, Nothing, "L1", New List(Of String), False, archive, , , False, True)
        Assert.Equal("content of P.PDBX", File.ReadAllText(target & "\USER\P.USR\P.PDBX"))
        Assert.Equal("content of ECU.WDB", File.ReadAllText(target & "\DEVICE\ECU.WDB"))
    End Sub

    <Fact>
    Public Sub DeflateArchiveTakesFilesAndGivesThemBack()
        Dim source = DataFolder("deflate")
        File.WriteAllText(source & "\MAINDIR.TMP", "")
        Directory.CreateDirectory(source & "\DEVICE")
        File.WriteAllText(source & "\DEVICE\ECU.WDB", "deflated content")
        Dim xip = Path.Combine(DataFolder("deflateout"), "D.XIP")
        ' FileMode.CreateNew fails if the file exists, and DataFolder's wipe keeps it absent.
        Dim archive As New ZipFile(xip, 4, FileMode.CreateNew, FileAccess.ReadWrite, True)
        archive.Add(source & "\MAINDIR.TMP")
        archive.Add(source & "\DEVICE\ECU.WDB")
        archive.Close()
        Dim target = DataFolder("deflatein")
        ' Reopened read-only, and ExtractAll reports success as True.
        Dim reopened As New ZipFile(xip, FileMode.Open, FileAccess.Read, True)
        Assert.True(reopened.ExtractAll(target))
        reopened.Close()
        Assert.Equal("deflated content", File.ReadAllText(target & "\DEVICE\ECU.WDB"))
    End Sub

    <Fact>
    Public Sub PasswordZipIsExtractedAndAPlainOneRefused()
        Dim made = DataFolder("zips")
        Dim zip = Path.Combine(made, "P.ZIP")
        Using z As New Ionic.Zip.ZipFile
            z.Password = "ZIP_PASSWORD_PLACEHOLDER"
            ' AES-256 with a password, the kind of zip the import is expected to extract.
            z.Encryption = Ionic.Zip.EncryptionAlgorithm.WinZipAes256
            z.AddEntry("USER/P.USR/P.PDBX", "profile")
            z.Save(zip)
        End Using
        Dim plain = Path.Combine(made, "PLAIN.ZIP")
        Using z As New Ionic.Zip.ZipFile
            ' No password on this one, and the assertion below expects nothing from it in target.
            z.AddEntry("PLAIN.PDBX", "plain")
            z.Save(plain)
        End Using

        Dim target = DataFolder("fromzip")
        ' Both zips go into the same target, each with a new form.
        For Each archive In {zip, plain}
            Dim import As New CompressionForm(Nothing)
            import.CaricaDati(1, target, Nothing, "L1", New List(Of String), False, archive, , , False, True)
        Next
        Assert.Equal("profile", File.ReadAllText(Path.Combine(target, "USER", "P.USR", "P.PDBX")))
        Assert.False(File.Exists(Path.Combine(target, "PLAIN.PDBX")))
    End Sub
End Class
