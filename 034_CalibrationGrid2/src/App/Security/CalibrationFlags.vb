Imports App.State

''' <summary>
''' The calibration categories the interface's permission key allows to load from the ECU (main, setup, learn and
''' custom). The key is read through the first open calibration's communication object; without one, or when the
''' read fails, no category is allowed. Callers reach the read under several names (after a failed read, before a
''' window opens, after going online, when the menus are refreshed); the argument asks for a real read instead of
''' the cached key.
''' </summary>
Module CalibrationFlags

    Public MainCalibrationEnabled As Boolean
    Public SetupCalibrationEnabled As Boolean
    Public LearnCalibrationEnabled As Boolean
    Public CustomCalibrationEnabled As Boolean
    ' The 3D window's index, none (-1) at start.
    Public Index3D As Integer = -1

    ' Byte 14 of the key: bit 0 main, 1 setup, 2 learn, 3 custom; bit 7 grants the four.
    Private Const CategoryByte As Integer = 14

    Public Sub ResetLicenseCache(ByVal forceRead As Boolean)
        MainCalibrationEnabled = False
        SetupCalibrationEnabled = False
        LearnCalibrationEnabled = False
        CustomCalibrationEnabled = False
        Dim comm As VallaLin.SyneBex = Nothing
        If ApplicationState.Calibrations IsNot Nothing Then
            For Each c In ApplicationState.Calibrations
                If c IsNot Nothing AndAlso c.ECTCommObj IsNot Nothing Then comm = c.ECTCommObj : Exit For
            Next
        End If
        If comm Is Nothing Then Exit Sub
        Dim key(31) As Byte
        If Not comm.SCO_LeggiAutorizzazioni(key, forceRead) Then Exit Sub
        Dim b As Byte = key(CategoryByte)
        Dim all As Boolean = GallaNor.MathModule.Valore_dei_bit(b, 7, 7) = 1
        MainCalibrationEnabled = all Or GallaNor.MathModule.Valore_dei_bit(b, 0, 0) = 1
        SetupCalibrationEnabled = all Or GallaNor.MathModule.Valore_dei_bit(b, 1, 1) = 1
        LearnCalibrationEnabled = all Or GallaNor.MathModule.Valore_dei_bit(b, 2, 2) = 1
        CustomCalibrationEnabled = all Or GallaNor.MathModule.Valore_dei_bit(b, 3, 3) = 1
    End Sub

    Public Sub SetEnabled(ByVal forceRead As Boolean)
        ResetLicenseCache(forceRead)
    End Sub

    Public Sub SetOnline(ByVal forceRead As Boolean)
        ResetLicenseCache(forceRead)
    End Sub

    Public Sub UpdateCommandState(ByVal forceRead As Boolean)
        ResetLicenseCache(forceRead)
    End Sub

    Public Sub AbilitaDisabilitaMenu(ByVal forceRead As Boolean)
        ResetLicenseCache(forceRead)
    End Sub

End Module
