Namespace DeviceTools
Partial Friend Module DeviceGridSelection

    ''' <summary>
    ''' Classifies a file by its extension through the device's memory map: the row whose ID is the
    ''' extension gives the calibration category (CalibrationType); a calibration (any category but
    ''' 0, the binaries) is one whose table is built into the binary image sent to its area. An
    ''' extension the map does not hold leaves both values as they are.
    ''' </summary>
    Public Sub CheckCalibrationExtension(ByVal extension As String, ByVal deviceData As DataSet, ByRef isBinary As Boolean, ByRef category As LandaVik.LorneNex.SoftwareCategory)
        If deviceData Is Nothing OrElse Not deviceData.Tables.Contains("MemoryMap") Then Exit Sub
        Dim id As String = extension.Trim("."c).ToUpper.Replace("'", "''")
        Dim rows() As DataRow = deviceData.Tables("MemoryMap").Select("ID = '" & id & "'")
        If rows.Length = 0 Then Exit Sub
        If deviceData.Tables("MemoryMap").Columns.Contains("CalibrationType") AndAlso Not IsDBNull(rows(0)("CalibrationType")) Then
            category = CType(CInt(rows(0)("CalibrationType")), LandaVik.LorneNex.SoftwareCategory)
        End If
        isBinary = category <> LandaVik.LorneNex.SoftwareCategory.NotACalibration
    End Sub

End Module
End Namespace
