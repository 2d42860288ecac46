Imports GallaNor
Imports LandaVik
Imports CalibrationTransfer

''' <summary>Receiving maps online: the file name and date written into the map's name field, the MD5 check against a reference file.</summary>
<Collection("memory interface")>
Public Class ReceiveTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    Private Function ProgramMain(seed As Integer) As Byte()
        Dim map(255) As Byte
        Call New Random(seed).NextBytes(map)
        Dim changedId, newId As Boolean
        Assert.Equal(0, DeviceTools.DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New HybridData(map), "MAIN.ECF", LorneNex.SoftwareCategory.Main, 0, session.DeviceFile, "",
                                                                       New TalvaLor.Programming.Instruction() {}, New CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
        Return map
    End Function

    Private Function Folder(name As String) As String
        Dim f = Path.Combine(session.DataFolder, name)
        Directory.CreateDirectory(f)
        Return f
    End Function

    ' Presses OK on the next message box and hands back its text.
    Friend Shared Function NextMessage() As Func(Of String)
        Dim shown As String = Nothing
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.FindForm().GetType().Name = "MessageBoxForm",
                               Sub(c)
                                   Dim box = c.FindForm()
                                   shown = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                   CType(c, Button).PerformClick()
                               End Sub)
        Return Function() shown
    End Function

    <Fact>
    Public Sub ReceivedMainMapTakesTheFileNameAndDateInItsNameField()
        Dim map = ProgramMain(71)
        Dim target = Folder("named")
        AppSession.DeviceSetupModule.NameAndDateChangeEnabled = 1
        AppSession.DeviceSetupModule.NameAndDateChangeConfirmation = 0
        ' the new checksum is asked for (message 92) and answered Yes
        FileChooser.Choose("Save", Path.Combine(target, "NEWNAME.BIN"),
                           Sub() DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Yes" AndAlso c.FindForm().GetType().Name = "MessageBoxForm", Sub(c) CType(c, Button).PerformClick()))
        Assert.Equal(0, CalibrationTransferModule.DownloadCalibration("", False, 1, LorneNex.SoftwareCategory.Main, 1, "MAPCS", "", session.DeviceFile, Nothing, target, ""))

        Dim saved = File.ReadAllBytes(Path.Combine(target, "NEWNAME.BIN"))
        ' the name, padded, and the date and time right-aligned in the 32 bytes of the name field
        Dim field = Text.Encoding.ASCII.GetString(saved, 0, 32)
        Assert.StartsWith("NEWNAME ", field)
        Assert.Matches("^NEWNAME +" & Text.RegularExpressions.Regex.Escape(StringModule.DataMeseGiornoAnno()) & " +\d{1,2}:\d\d$", field)
        Assert.Equal(map.Skip(32).Take(222), saved.Skip(32).Take(222))
        ' the checksum is computed over the map with its new name
        Dim sum = saved.Take(254).Sum(Function(b) CInt(b)) Mod 65536
        Assert.Equal({CByte(sum And &HFF), CByte(sum >> 8)}, saved.Skip(254).ToArray())
    End Sub

    <Fact>
    Public Sub Md5CheckOfAChangedFileFails()
        Dim map = ProgramMain(73)
        map(100) = CByte(map(100) Xor 1)
        Dim reference = Path.Combine(Folder("md5"), "CHANGED.MD5")
        File.WriteAllText(reference, String.Concat(Security.Cryptography.MD5.Create().ComputeHash(map).Select(Function(b) b.ToString("x2"))))

        FileChooser.Choose("Open", reference)
        Dim message = NextMessage()
        Assert.Equal(0, CalibrationTransferModule.DownloadCalibration("", True, 1, LorneNex.SoftwareCategory.Main, 1, "", "", session.DeviceFile, Nothing, "", ""))
        ' message 187: the digests differ
        Assert.Equal(MenuData.MenuItems.MainMenuData.Tables("MsgBox").Select("ID='MSG187'")(0)(AppSession.DeviceSetupModule.LanguageCode), message())
    End Sub
End Class
