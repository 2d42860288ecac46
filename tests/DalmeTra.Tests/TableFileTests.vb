''' <summary>
''' A calibration file of the older kinds (.TAB main, .ECF setup, .LRN learn) opened into a window as the editor opens one
''' (CalibrationManager.OpenCalibrationFile): a text table is lines of decimal byte values, anything else is the bytes
''' themselves.
''' </summary>
Public Class TableFileTests
    ' IDLE_SPEED 1000, MAX_LOAD 90, the checksum 325, then the maps and the curve.
    Private ReadOnly table As Byte() = {&HE8, &H3, 90, 0, 69, 1, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9, 10, 20, 30, 40, 50, 60, 1, 2, 3, 4, 5, 6, 7, 8, 9}

    <Fact>
    Public Sub TextAndBinaryTabFilesOpenIntoTheTable()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim c = window.Calibration
            c.Requested_Calibration_Category_assignment = LandaVik.LorneNex.SoftwareCategory.MainCalibration
            Dim text = IO.Path.Combine(window.Data, "ENGINE.TAB")
            IO.File.WriteAllText(text, String.Join(" ", table.Take(12)) & vbCrLf & String.Join("  ", table.Skip(12)) & vbCrLf)
            Assert.True(AppOptions.CalibrationManager.OpenCalibrationFile(0, "T", False, text))
            Assert.Equal(table, c.Calibration_0based_Array.Take(38))
            Assert.Equal(1000, CInt(c.Calibration_0based_Array(0)) + 256 * c.Calibration_0based_Array(1))

            Dim binary = IO.Path.Combine(window.Data, "BINARY.TAB")
            Dim other = CType(table.Clone(), Byte())
            other(0) = &HB0 : other(1) = &H4 : other(4) = &HE
            IO.File.WriteAllBytes(binary, other)
            Assert.True(AppOptions.CalibrationManager.OpenCalibrationFile(0, "T", False, binary))
            Assert.Equal(other, c.Calibration_0based_Array.Take(38))
        End Using
    End Sub

    <Fact>
    Public Sub TextWithAValueOutsideAByteIsReadAsBytes()
        ' "256" is no byte value: the file is not a text table and its characters are the table.
        Dim bytes = Text.Encoding.ASCII.GetBytes("1 2 256" & vbCrLf)
        Dim table As Byte() = Nothing
        Assert.False(GallaNor.ECTCalibrationMethods.CalibrationASCIIFormatOrXML(bytes, ".TAB", ""))
        Assert.True(GallaNor.ECTCalibrationMethods.ConvertiTabellaInArrayBase0(Text.Encoding.ASCII.GetBytes("1 2 255" & vbCrLf), table))
        Assert.Equal(New Byte() {1, 2, 255}, table)
    End Sub
End Class
