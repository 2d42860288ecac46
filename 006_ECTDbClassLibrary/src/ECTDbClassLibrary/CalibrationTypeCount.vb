Namespace ECTDbClassLibrary
Public Class CalibrationTypeCount
    Private _CountDownloadableCalibration As Integer ' Number of Available downloadable calibrations 
    Private _CountUploadableCalibration As Integer 'Number of Available Uploadable calibrations 
    Private _CountEditableCalibration As Integer 'Number of Available editable calibrations 
    Private _CountExportableCalibration As Integer 'Number of Available exportable calibrations 

    Public Property DownloadableCalibrationCount() As Integer
        Get
            Return _CountDownloadableCalibration
        End Get

        Set(value As Integer)
            _CountDownloadableCalibration = value
        End Set
    End Property

    Public Property UploadableCalibrationCount() As Integer
        Get
            Return _CountUploadableCalibration
        End Get

        Set(value As Integer)
            _CountUploadableCalibration = value
        End Set
    End Property

    Public Property EditableCalibrationCount() As Integer
        Get
            Return _CountEditableCalibration
        End Get

        Set(value As Integer)
            _CountEditableCalibration = value
        End Set
    End Property

    Public Property ExportableCalibrationCount() As Integer
        Get
            Return _CountExportableCalibration
        End Get

        Set(value As Integer)
            _CountExportableCalibration = value
        End Set
    End Property


    Public Sub Initialize()
        _CountDownloadableCalibration = 0 ' Number of Available downloadable calibrations 
        _CountUploadableCalibration = 0 'Number of Available Uploadable calibrations 
        _CountEditableCalibration = 0 'Number of Available editable calibrations 
        _CountExportableCalibration = 0 'Number of Available exportable calibrations 
    End Sub


End Class
End Namespace
