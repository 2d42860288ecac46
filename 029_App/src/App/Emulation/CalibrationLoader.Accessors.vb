Namespace App.Emulation
Partial Module CalibrationLoader

    ''' <summary>
    ''' What the ASAP3 client did with a channel or calibration item shown in the tables: read (None) or
    ''' written (Written), as the Sync* procedures set it.
    ''' </summary>
    Public Enum ChannelState As Integer
        None = 0
        Written = 1
    End Enum

    ''' <summary>
    ''' The calibrations of the device being served (LoadCalibrationObjects reads them under this name).
    ''' </summary>
    Private ReadOnly Property Calibration As Asap3ClassLibrary.Asap3Calibration()
        Get
            Return CurrentDevice.Calibration
        End Get
    End Property

    Private ReadOnly Property databaseIsEncrypted As Boolean
        Get
            Return CurrentDevice.databaseIsEncrypted
        End Get
    End Property

    ''' <summary>
    ''' The evaluator of the descriptors' limit formulas.
    ''' </summary>
    Private Function GetActiveEvaluator() As GallaNor.Evaluator
        Return EvaluatorTest
    End Function

End Module
End Namespace
