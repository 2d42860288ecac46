Namespace SettingsIO
''' <summary>
''' Written from its callers: the calibration database file the editor has open, and the id this program puts in wParam
''' of its window messages (a broadcast carrying it comes from this editor itself).
''' </summary>
Module SettingsLoader

    Public CurrentCalibrationDatabaseFullFileName As String = ""

    ' The editor options stored in the profile (read again by the start-up after the other settings).
    Public Sub LoadAll()
        App.Data.StartupModule.LoadEditorOptions()
    End Sub

    Public Function Get_UniqueWindowId() As Integer
        Return LandaVik.LorneNex.APP_IDs.ECT_CALIBRATIONEDITOR
    End Function

End Module
End Namespace
