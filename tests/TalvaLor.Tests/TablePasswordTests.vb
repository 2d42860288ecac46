Imports Microsoft.Win32
Imports TalvaLor
Imports VallaLin

''' <summary>
''' The table password check of a protected calibration, against the password the simulated ECU keeps
''' at the password address; the password prompts are answered by a driver.
''' </summary>
Public Class TablePasswordTests
    Private Const Device As String = "TESTECU"
    Private Const PasswordAddress As ULong = &H6000UL

    ' Answers every password prompt that shows with the given texts, in turn.
    Private Shared Function Answer(ParamArray texts As String()) As List(Of String)
        Dim asked As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   Dim box = DialogDriver.AllControls(f).FirstOrDefault(Function(c) c.Name = "Testo")
                                   If box Is Nothing OrElse Not box.Visible OrElse f.Tag IsNot Nothing Then Continue For
                                   f.Tag = "answered"
                                   box.Text = texts(asked.Count)
                                   asked.Add(box.Text)
                                   If asked.Count = texts.Length Then t.Stop()
                                   CType(DialogDriver.AllControls(f).First(Function(c) c.Name = "_comandi_0"), Button).PerformClick()
                               Next
                           End Sub
        t.Start()
        Return asked
    End Function

    <Fact>
    Public Sub PasswordIsAskedUntilRightThenRememberedAndAttemptsAreLimited()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("TalvaLor.Tests"))
        comm.DevIDVAR(Device) = New GallaNor.DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        Dim menu = DialogDriver.Menu("InputBox", {"INP1", "Table password", "P", ""})
        menu.Tables.Add(DialogDriver.Menu("MsgBox_Types", {"P", "Password", "P", ""}).Tables(0).Copy())
        Dim modifier As New CalibrationModifier(Nothing, Nothing, "TalvaLor.Tests", 2)
        Dim asked, changed, limit As Boolean
        Dim check = Function(always As Boolean) modifier.Check_Parola_Tabelle("Test", True, comm, Device, PasswordAddress, 1, menu, "L1", always, asked, changed, limit)

        ' No password kept: passes without asking.
        comm.WriteCAN_XBasedBuffer(Device, PasswordAddress, New Byte(31) {}, 0, 32)
        Assert.True(check(False))
        Assert.False(asked)

        comm.WriteCAN_XBasedBuffer(Device, PasswordAddress, Text.Encoding.ASCII.GetBytes("OPEN SESAME".PadRight(32, Chr(0))), 0, 32)
        Dim answers = Answer("open", "OPEN SESAME")
        Assert.True(check(False))
        Assert.Equal(2, answers.Count)
        Assert.True(asked)
        ' Remembered for this device and table: not asked again.
        Assert.True(check(False))
        Assert.False(asked)

        ' Forgotten (another tool set a new one), then three wrong answers.
        modifier.SetCommonPassword(Device, 1, "")
        answers = Answer("a", "b", "c")
        Assert.False(check(False))
        Assert.Equal(3, answers.Count)
        Assert.True(limit)
        comm.LiberaClientEChiudiServer()
    End Sub
End Class
