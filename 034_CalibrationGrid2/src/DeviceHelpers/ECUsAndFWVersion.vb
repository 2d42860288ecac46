''' <summary>
''' The start window's names of a device's firmware check result (DeviceMapClass.SourceError, GallaNor.SourceError):
''' the application's firmware matches, the ECU's firmware id differs from the device's, or the device has no id.
''' </summary>
Public Class ECUsAndFWVersion
    Public Enum VersionsSource
        Application = GallaNor.SourceError.NO_ERROR
        device_part_number = GallaNor.SourceError.NOT_FOUND
        sw_part_number = GallaNor.SourceError.NO_SOURCE_ID
    End Enum
End Class
