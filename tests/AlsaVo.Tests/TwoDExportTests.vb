' Tests TwoDClass, which exports logged samples in the 2D logger format. The first test runs a
' full export: it creates an event folder under Data beside the entry assembly and builds a
' channel table and a sample matrix. It registers the dialog clicks with WhenShown before calling
' TwoDConvertion. It then checks the text header, the binary header and one channel's sample file
' in LOG.MES. The second test calls NormalizeMatrix alone to check the sampling rate it returns.
Imports AlsaVo

''' <summary>A logged session exported to the 2D logger format through the event dialog, as the charting library calls it.</summary>
Public Class TwoDExportTests

    <Fact>
    Public Sub SamplesAreWrittenUnderTheChosenEventWithTheirHeaders()
        ' Events are the folders of Data beside the program (here the test runner); a new one is the newest.
        Dim data = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "Data")
        ' A GUID-named event is unique and, having just been created, is the newest folder, which
        ' the dialog proposes.
        Dim eventName = "EV" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(Path.Combine(data, eventName))

        Dim channels As New DataTable
        For Each c In {"Name", "Unit", "G1", "O1", "G2", "O2", "Signed", "DataRecordCount", "MaximumSamplingRate"}
            ' Name and Unit are strings, Signed is Boolean, and the other columns are Double.
            channels.Columns.Add(c, If(c = "Name" OrElse c = "Unit", GetType(String), If(c = "Signed", GetType(Boolean), GetType(Double))))
        Next
        ' G1 1, O1 0, G2 0, O2 1, not signed, 3 records at rate 10, matching the three samples per
        ' channel below.
        channels.Rows.Add("RPM", "rpm", 1, 0, 0, 1, False, 3, 10)
        channels.Rows.Add("T oil", "C", 1, 0, 0, 1, False, 3, 10)
        ' One row per channel in table order, sampled at the times 0, 0.1 and 0.2 passed to the
        ' export.
        Dim samples(,) As Double = {{1000, 2000, 3000}, {20, 21, 22}}

        ' The event dialog proposes the newest event folder; OK takes it, then the confirmation is closed.
        WhenShown(Function(c) c.Name = "cmdSelEvent",
                  Sub(c)
                      ' Registered inside the first handler, so it waits for the message box that
                      ' only appears after the event is chosen.
                      WhenShown(Function(m) TypeOf m Is Button AndAlso m.Text = "OK" AndAlso m.FindForm().GetType().Name = "MessageBoxForm", Sub(m) CType(m, Button).PerformClick())
                      CType(c, Button).PerformClick()
                  End Sub)
        Dim export As New TwoDClass(1, "L1", Menu("MsgBox", {"MSG1", "Done", "I", ""}), Menu("MsgBox_Types", {"I", "", "", "0x40"}))
        Using owner As New Form
            Assert.True(export.TwoDConvertion(owner, "LOG", channels, 0.3, New DateTime(2024, 3, 5), "session", {0, 0.1, 0.2}, samples, False))
        End Using

        Dim dir = Path.Combine(data, eventName, "LOG.MES")
        Dim info = File.ReadAllLines(Path.Combine(dir, "LOG.HED"))
        Assert.Contains("Date = 05.03.24", info)
        Assert.Contains("D3=T_oil [C]  10 [Hz]", info)
        Dim header = File.ReadAllBytes(Path.Combine(dir, "LOG.LDF"))
        ' LOG.LDF starts with two little-endian Int32 values, 64 and 0x64 (100), followed by the
        ' ASCII tag 2D.
        Assert.Equal(64, BitConverter.ToInt32(header, 0))
        Assert.Equal(&H64, BitConverter.ToInt32(header, 4))
        Assert.Equal("2D", Text.Encoding.ASCII.GetString(header, 8, 2))
        Dim rpm = File.ReadAllBytes(Path.Combine(dir, "LOG.A002"))
        ' The folder is deleted before the last assertion, so a failure there still leaves no
        ' event behind.
        Directory.Delete(Path.Combine(data, eventName), True)
        ' RPM's samples land in LOG.A002 as consecutive 16-bit unsigned values, two bytes each.
        Assert.Equal({1000US, 2000US, 3000US}, Enumerable.Range(0, 3).Select(Function(i) BitConverter.ToUInt16(rpm, 2 * i)))
    End Sub

    <Fact>
    Public Sub ARateAboveTheHighestStandardOneIsResampledAt200Hz()
        Dim export As New TwoDClass(1, "L1", Menu("MsgBox", {"MSG1", "Done", "I", ""}), Menu("MsgBox_Types", {"I", "", "", "0x40"}))
        Dim rate As Double
        Dim times() As Double = {}
        Dim values(-1, -1) As Double
        ' A requested rate of 500 is above the highest standard rate, and the rate chosen comes
        ' back in the ByRef rate as 200.
        Assert.True(export.NormalizeMatrix(3, 0.3, 500, False, rate, {0, 0.1, 0.2}, times, {{1, 2, 3}}, values))
        Assert.Equal(200.0, rate)
    End Sub
End Class
