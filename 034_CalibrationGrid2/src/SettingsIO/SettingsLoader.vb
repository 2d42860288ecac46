Namespace SettingsIO
''' <summary>
''' Written from its callers: the calibration database file the editor has open, and the id this program puts in wParam
''' of its window messages (a broadcast carrying it comes from this editor itself).
''' </summary>
Module SettingsLoader

    Public CurrentCalibrationDatabaseFullFileName As String = ""

    Public Function Get_UniqueWindowId() As Integer
        Return LandaVik.LorneNex.APP_IDs.ECT_CALIBRATIONEDITOR
    End Function

End Module
End Namespace
