' Tests the calibration routines of ECTCalibrationMethods and the descriptor classes. It builds
' descriptor objects from a device DataSet, with fillers for gaps and a list of rejects, and
' converts curves, shared-axis curves and maps between memory bytes and engineering values in both
' directions. It also checks the deep copies Clone makes and reads S-records into a chosen address
' range. Each test builds its own device, descriptor or memory array, so no state is shared
' between them.
Imports System.Data
Imports System.Text
Imports GallaNor

Public Class CalibrationTests

    ' A device of calibration type "T": two scalars scaled by S1 (engineering = 2 * raw) with a
    ' gap between them, and one naming a scaling the device lacks.
    Private Shared Function Device() As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("Microchip").Columns.Add("MC_LSBMSB")
        ds.Tables("Microchip").Rows.Add(True)
        For Each name In {"CalibrationLimits", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            ds.Tables.Add(name).Columns.Add("CalibrationTypeID")
        Next
        Dim scalings = ds.Tables.Add("CalibrationScalings")
        For Each c In {"ID", "Type", "G1", "O1", "G2", "O2", "RangeCorrectionModeForEquiSpacedBP"}
            scalings.Columns.Add(c)
        Next
        scalings.Rows.Add("S1", 1, 2, 0, 0, 1, 0)
        Dim values = ds.Tables.Add("CalibrationValues")
        For Each c In {"CalibrationTypeID", "GroupID", "FactoryName", "Var_Unit", "Type", "OffsetByte", "OffsetBit", "NByte", "NBit",
                       "NByteSingleValue", "Signed", "Var_Format", "Var_ScalingID", "Var_MinEdit", "Var_MaxEdit"}
            values.Columns.Add(c)
        Next
        ' SPEED covers byte 0, LOAD bytes 4 and 5, BROKEN byte 8; bytes 1 to 3 are the gap.
        values.Rows.Add("T", "g1", "SPEED", "rpm", 1, 0, 0, 1, 0, 1, False, "0", "S1", 0, 510)
        values.Rows.Add("T", "g1", "LOAD", "%", 1, 4, 0, 2, 0, 2, False, "0", "S1", 0, 100)
        values.Rows.Add("T", "g2", "BROKEN", "", 1, 8, 0, 1, 0, 1, False, "0", "MISSING", 0, 1)
        Return ds
    End Function

    <Fact>
    Public Sub DescriptorDataSetGivesObjectsWithFillersAndRejects()
        Dim objects() As OggettoDescrittoreClassFromDatabase = Nothing
        Dim wrong() As OggettoDescrittoreClassFromDatabase = Nothing
        ECTCalibrationMethods.RicavaOggettiSenzaBuchi(Device(), objects, wrong, "T", False, False, "")

        ' Index 0 is skipped; the filler between SPEED (ending after byte 0) and LOAD (starting at
        ' byte 4) starts at byte 1 and is 3 bytes long.
        Assert.Equal({"SPEED", "", "LOAD"}, objects.Skip(1).Select(Function(o) o.FactoryName).ToArray())
        Assert.Equal("Spare_3.0", objects(2).DescrizioneOggetto(1))
        Assert.Equal(1, objects(2).byte_inizio.QByte)
        Assert.Equal(3, objects(2).lunghezza_in_bytes.QByte)
        ' Raw 255 through S1 gives 2 * 255 + 0 = 510, SPEED's edit maximum.
        Assert.Equal(510.0, objects(1).riga(2).Scaling.BintoingDouble_X(255, 1, False))
        ' the object whose scaling is missing is moved out, and its slot did not keep its name
        Assert.Equal("BROKEN", Assert.Single(wrong).FactoryName)
    End Sub

    ' A curve of 3 points (type 2): axis bytes first, then the values; both scaled by 2.
    Private Shared Function Curve() As OggettoDescrittoreClassFromDatabase
        ' Start byte 2: axis at bytes 2 to 4, values at 5 to 7; riga(2) scales the axis and
        ' riga(3) the values.
        Dim c As New OggettoDescrittoreClassFromDatabase With {.tipo = 2, .Bp1Count = 3, .BytesSingolaVar = 1}
        c.byte_inizio.QByte = 2
        c.riga(2).Scaling = New ScaleConverter(2, 0, 0, 1)
        c.riga(3).Scaling = New ScaleConverter(2, 0, 0, 1)
        Return c
    End Function

    <Fact>
    Public Sub CurveEngineeringValuesGoToBinaryAndBack()
        Dim memory As Byte() = {0, 0, 10, 20, 30, 1, 2, 3, 0}
        Dim values(,) As Double = Nothing, texts(,) As String = Nothing, raws(,) As Long = Nothing
        ' Row 0 of the matrix holds the axis and row 1 the values, columns from 1: bytes 10, 20,
        ' 30 give 20, 40, 60 and bytes 1, 2, 3 give 2, 4, 6.
        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(Curve(), Nothing, memory, True, values, texts, raws)
        Assert.Equal({20.0, 40.0, 60.0}, {values(0, 1), values(0, 2), values(0, 3)})
        Assert.Equal({2.0, 4.0, 6.0}, {values(1, 1), values(1, 2), values(1, 3)})

        values(0, 3) = 100
        values(1, 2) = 50
        ' 100 becomes raw 50 at byte 4 and 50 becomes raw 25 at byte 6; every other byte is
        ' written back unchanged.
        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(Curve(), Nothing, memory, True, values, texts, raws)
        Assert.Equal(New Byte() {0, 0, 10, 20, 50, 1, 25, 3, 0}, memory)
    End Sub

    <Fact>
    Public Sub CurveOnASharedAxisKeepsItsValuesAtItsStart()
        ' a type 67 curve at byte 5 whose axis is the 3 points of the curve at byte 2
        Dim c As New OggettoDescrittoreClassFromDatabase With {.tipo = 67, .Bp1Count = 3, .BytesSingolaVar = 1, .ArrayConAssiCondivisi = True, .Bp1SharedAxes_Index = 0}
        c.byte_inizio.QByte = 5
        c.riga(2).Scaling = New ScaleConverter(2, 0, 0, 1)
        Dim memory As Byte() = {0, 0, 10, 20, 30, 1, 2, 3, 0, 0, 0}
        Dim values(,) As Double = Nothing, texts(,) As String = Nothing, raws(,) As Long = Nothing
        ' The axis comes from the curve at Bp1SharedAxes_Index in the array passed, from its bytes
        ' 2 to 4, while this curve's three values start at byte 5 with no axis before them.
        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(c, {Curve()}, memory, True, values, texts, raws)
        Assert.Equal({20.0, 40.0, 60.0, 2.0, 4.0, 6.0}, {values(0, 1), values(0, 2), values(0, 3), values(1, 1), values(1, 2), values(1, 3)})
        values(1, 2) = 50
        ' Only byte 6 changes (50 / 2 = 25); the shared axis bytes stay as they were.
        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(c, {Curve()}, memory, True, values, texts, raws)
        Assert.Equal(New Byte() {0, 0, 10, 20, 30, 1, 25, 3, 0, 0, 0}, memory)
    End Sub

    <Fact>
    Public Sub OneByteMapAxesSitOneByteApart()
        ' a 2 x 2 map (type 5) of one-byte elements: the first axis, the second, then the body
        Dim m As New OggettoDescrittoreClassFromDatabase With {.tipo = 5, .Bp1Count = 2, .Bp2Count = 2, .BytesSingolaVar = 1}
        For r = 2 To 4 : m.riga(r).Scaling = New ScaleConverter(2, 0, 0, 1) : Next
        ' With start byte 0: first axis at bytes 0 and 1, second axis at bytes 2 and 3, body at
        ' bytes 4 to 7.
        Dim memory As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}
        Dim values(,) As Double = Nothing, texts(,) As String = Nothing, raws(,) As Long = Nothing
        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(m, Nothing, memory, True, values, texts, raws)
        ' The first axis fills row 0 and the second axis column 0 of the matrix.
        Assert.Equal({2.0, 4.0, 6.0, 8.0}, {values(0, 1), values(0, 2), values(1, 0), values(2, 0)})
        values(0, 2) = 40
        values(2, 0) = 60
        ' 40 / 2 = 20 lands in byte 1 and 60 / 2 = 30 in byte 3; the body bytes are untouched.
        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(m, Nothing, memory, True, values, texts, raws)
        Assert.Equal(New Byte() {1, 20, 3, 30, 5, 6, 7, 8}, memory)
    End Sub

    <Fact>
    Public Sub CloneKeepsItsOwnRows()
        Dim source As New OggettoDescrittoreClassFromDatabase
        source.riga(2).VarName = "A"
        ' Changing the source after cloning must not reach the copy, so riga is copied and not
        ' shared, in both descriptor classes.
        Dim copy = CType(source.Clone(), OggettoDescrittoreClassFromDatabase)
        source.riga(2).VarName = "B"
        Assert.Equal("A", copy.riga(2).VarName)
        Dim fileSource As New OggettoDescrittoreClassProDesFile
        fileSource.riga(2).VarName = "A"
        Dim fileCopy = CType(fileSource.Clone(), OggettoDescrittoreClassProDesFile)
        fileSource.riga(2).VarName = "B"
        Assert.Equal("A", fileCopy.riga(2).VarName)
    End Sub

    <Fact>
    Public Sub CloneKeepsItsOwnPlaces()
        Dim source As New OggettoDescrittoreClassFromDatabase
        source.Places.Add("1;A")
        ' The same holds for Places: the copy keeps only the entry made before cloning.
        Dim copy = CType(source.Clone(), OggettoDescrittoreClassFromDatabase)
        source.Places.Add("2;B")
        Assert.Equal({"1;A"}, copy.Places.ToArray())
        Assert.Equal({"1;A", "2;B"}, source.Places.ToArray())
        Dim fileSource As New OggettoDescrittoreClassProDesFile
        fileSource.Places.Add("1;A")
        Assert.Equal({"1;A"}, CType(fileSource.Clone(), OggettoDescrittoreClassProDesFile).Places.ToArray())
    End Sub

    <Fact>
    Public Sub SRecordsAreConvertedToTheChosenRange()
        ' S1 records at 0x1000 and 0x1004, a header and an end record.
        Dim s19 = "S00600004844521B" & vbCrLf & "S1071000DEADBEEFB0" & vbCrLf & "S1051004AA55E7" & vbCrLf & "S9031000EC" & vbCrLf
        Dim image As Byte() = Nothing, message As String = Nothing
        ' The range 0x1002 to 0x1007 is inclusive, 6 bytes: BE EF come from the end of the first
        ' record, AA 55 from the second, and the two addresses no record covers are 0. A return of
        ' 0 means success.
        Assert.Equal(0, ECTCalibrationMethods.ConvertiDaSrecord(Encoding.ASCII.GetBytes(s19), image, message, &H1002UI, &H1007UI))
        Assert.Equal(New Byte() {&HBE, &HEF, &HAA, &H55, 0, 0}, image)
        Assert.Equal("", message)
    End Sub

    <Fact>
    Public Sub SRecordWithWrongChecksumIsRefused()
        Dim image As Byte() = {7}, message As String = Nothing
        ' The first record again with a different last byte (BD instead of B0) fails its checksum;
        ' the image passed in is left untouched.
        Assert.NotEqual(0, ECTCalibrationMethods.ConvertiDaSrecord(Encoding.ASCII.GetBytes("S1071000DEADBEEFBD" & vbCrLf), image, message, 0UI, &HFFFFUI))
        Assert.Equal(New Byte() {7}, image)
        Assert.Contains("checksum", message)
    End Sub

End Class
