Imports System.Net.Sockets
Imports App.Devices
Imports AppState
Imports DeviceLink

<Collection("Displays")>
Public Class KnobBoxTests

    ''' <summary>A message to or from the knob host: its length (4 bytes, LSB first), then its bytes.</summary>
    Private Shared Sub Send(s As NetworkStream, data As Byte())
        s.Write(BitConverter.GetBytes(data.Length), 0, 4)
        s.Write(data, 0, data.Length)
    End Sub

    Private Shared Function Receive(s As NetworkStream) As Byte()
        Dim read = Function(n As Integer)
                       Dim buf(n - 1) As Byte, got = 0
                       While got < n
                           Dim t = s.ReadAsync(buf, got, n - got)
                           Assert.True(DisplaySession.PumpUntil(Function() t.IsCompleted, 10000))
                           Assert.True(t.Result > 0)
                           got += t.Result
                       End While
                       Return buf
                   End Function
        Return read(BitConverter.ToInt32(read(4), 0))
    End Function

    <Fact>
    Public Sub KnobTurnedOnTheTcpBoxMovesItsSliderAndTheEcusValue()
        Dim port = 20000 + New Random().Next(20000)
        Try
            ' beside rpm's measure box (2 bytes at 0x20000, 800) a slider of rpm driven by knob 1, set in its properties
            Dim rpm As VallaLin.CtrlWinClass = Nothing
            Dim w = DisplaySession.OpenRpmDisplay("KNOBS", 800UL, rpm)
            DisplaySession.PickChannel("rpm")
            DisplayState.DisplayForms(w).BuildChannelControls(MelriZa.CtrlTypeEnum.CT_POTENZIOMETRO)
            Dim slider = DisplayState.ControlCache(w).Values.Single(Function(c) c.tipo = MelriZa.CtrlTypeEnum.CT_POTENZIOMETRO)
            slider.PotSliderID = 1
            ' the options dialog: knob box over TCP/IP on the port
            DialogDriver.WhenShown(Function(c) c.Name = "ApplicationPropertyGrid" AndAlso c.Visible,
                                   Sub(c)
                                       Dim options = CType(CType(c, PropertyGrid).SelectedObject, MelriZa.CustomClass)
                                       options.ExternalKnobCommunicationType = MdiController.GetLocalizedText("frmSetCom", "ExternalKnobCommunicationType_TCPIP_OPTION")
                                       options.TCPIPPort = port
                                       c.FindForm().Close()
                                   End Sub)
            ZenmeRix.MainModule.ShowOptionsDialog()
            ' the next start reads them from the user's profile
            DeviceLinkModule.InterfaceActive = False : DeviceLinkModule.ConnectionMode = 0 : DeviceLinkModule.TcpPort = 0
            CalibrationOptions.ActiveTabTracker.ApplyOptions(True)
            ' F4: the link opens the box's listener
            BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            Assert.True(DeviceLinkModule.ConnectionOpen)
            Using box As New TcpClient("127.0.0.1", port)
                Dim s = box.GetStream()
                Send(s, Text.Encoding.ASCII.GetBytes("EVK@box"))
                ' the box gets the sliders' configuration: 1, "S", then the sliders (knob 1: rpm's scaling, 2 bytes, unsigned)
                Dim config = Receive(s)
                Assert.Equal(1UI, BitConverter.ToUInt32(config, 0))
                Assert.Equal(CUInt(AscW("S"c)), BitConverter.ToUInt32(config, 4))
                Assert.StartsWith("1,0,0,1,2,0,Engine speed,rpm,,,,0,65535;;;;;", Text.Encoding.ASCII.GetString(config, 8, config.Length - 8))
                ' knob 1 turned to 1234: 1, 0, the six knobs, the checksum (the frame's bytes sum to 0)
                Dim frame As New List(Of Byte)
                For Each v In {1UI, 0UI, 1234UI, 0UI, 0UI, 0UI, 0UI, 0UI}
                    frame.AddRange(BitConverter.GetBytes(v))
                Next
                frame.Add(CByte((256 - frame.Sum(Function(b) CInt(b)) Mod 256) Mod 256))
                Send(s, frame.ToArray())
                Assert.True(DisplaySession.PumpUntil(Function() DisplaySession.ReadEcu(&H20000UL, 2) = 1234UL, 10000))
                Assert.Equal(1234.0, slider.Dato_ING_Scaled)
                Assert.True(DisplaySession.PumpUntil(Function() rpm.Valore_ULONG_DaDevice = 1234UL, 5000))
                ' a frame whose checksum is wrong moves nothing
                frame(8) = 99 : Send(s, frame.ToArray())
                DisplaySession.Pump(1000)
                Assert.Equal(1234UL, DisplaySession.ReadEcu(&H20000UL, 2))
            End Using
            ' F4 again: the link closes
            BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            Assert.False(DeviceLinkModule.ConnectionOpen)
        Finally
            If DeviceLinkModule.LinkEnabled Then BitSequenceConversion.BitSequenceHelper.RunPeriodicUpdate()
            DeviceLinkModule.InterfaceActive = False
        End Try
    End Sub
End Class
