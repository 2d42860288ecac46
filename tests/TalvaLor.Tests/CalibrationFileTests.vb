Imports GallaNor
Imports TalvaLor

''' <summary>
''' Calibration buffers saved in each file format (CalibrationModule) and read back the way the suite
''' loads them (GallaNor's readers, with the native S-record converters).
''' </summary>
Public Class CalibrationFileTests

    <Fact>
    Public Sub MapSavedInEachFormatReadsBackEqual()
        Dim map(299) As Byte
        Call New Random(7).NextBytes(map)
        Dim folder = Path.Combine(Path.GetTempPath(), "map" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim message = ""

        For Each name In {"MAP.TABX", "MAP.TAB"}
            Dim file = Path.Combine(folder, name)
            Assert.True(CalibrationModule.SalvaBuffer(0, file, map, 0, False, "ECU.XML", "MAP", "", message))
            Dim back As HybridData = Nothing
            Assert.True(ECTCalibrationMethods.ConvertiTabellaInBinarioBase0ContenutoInHybridData(IO.File.ReadAllBytes(file), Path.GetExtension(file), back))
            Assert.Equal(map, back.Buffer)
        Next

        ' S-records through lib_data2s19: S19 widens to 24-bit addresses past 64K; the area is filled
        ' up to its end.
        For Each kind In {("S19", &HFFC0UL, 1), ("S37", &H12340000UL, 2)}
            Dim file = Path.Combine(folder, "MAP." & kind.Item1)
            Dim index As Integer, failed As Boolean
            Assert.True(CalibrationModule.SalvaBufferSRecord(kind.Item1, kind.Item2, kind.Item2 + 399UL, map, &HFF, file, -1, index, failed, message, Nothing, "L1"))
            Assert.Equal(kind.Item3, index)
            Dim image() As Byte = {}
            Assert.Equal(0, ECTCalibrationMethods.ConvertiDaSrecord(IO.File.ReadAllBytes(file), image, message, CUInt(kind.Item2), CUInt(kind.Item2 + 399UL)))
            Assert.Equal(map.Concat(Enumerable.Repeat(CByte(&HFF), 100)).ToArray(), image)
        Next
    End Sub

    <Fact>
    Public Sub HexSavedAcrossA64KPageKeepsEachByteAtItsAddress()
        Dim map(39) As Byte
        Call New Random(11).NextBytes(map)
        Dim file = Path.Combine(Path.GetTempPath(), "map" & Guid.NewGuid().ToString("N") & ".HEX")
        Dim message = ""
        ' Start not 16-byte aligned, 8 bytes below the page boundary at &H10000.
        Assert.True(CalibrationModule.SalvaBuffer(&HFFF8UL, file, map, 0, False, "ECU.XML", "MAP", "", message))

        ' Intel HEX read back: type 04 gives the upper 16 address bits, type 00 carries the data.
        Dim image As New Dictionary(Of ULong, Byte)
        Dim upper As ULong = 0
        For Each line In IO.File.ReadAllLines(file)
            Dim record = Enumerable.Range(0, (line.Length - 1) \ 2).Select(Function(k) Convert.ToByte(line.Substring(1 + 2 * k, 2), 16)).ToArray()
            If record(3) = 4 Then upper = (CULng(record(4)) << 24) Or (CULng(record(5)) << 16)
            If record(3) = 0 Then
                For k = 0 To record(0) - 1
                    image.Add(upper + CULng(record(1)) * 256UL + record(2) + CULng(k), record(4 + k))
                Next
            End If
        Next
        Assert.Equal(Enumerable.Range(0, 40).Select(Function(k) &HFFF8UL + CULng(k)).ToArray(), image.Keys.OrderBy(Function(a) a).ToArray())
        Assert.Equal(map, image.OrderBy(Function(p) p.Key).Select(Function(p) p.Value).ToArray())
    End Sub
End Class
