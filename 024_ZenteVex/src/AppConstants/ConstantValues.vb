Namespace AppConstants
Friend Module ConstantValues
    '-----------------------------------------------------------------
    Public DiagDevicePath As String
    ''' <summary>
    ''' These four column indexes hold the consecutive values 0 to 3 but are writable fields, so any
    ''' code can reassign them.
    ''' </summary>
    Public OnTimeBitsColumn As Integer = 0
    Public OffTimeBitsColumn As Integer = 1
    Public TimesColumn As Integer = 2
    Public CommandColumn As Integer = 3
    Public DiagGroupText As String
    Public ReportRowCount As Integer
    Public ActionsGridRow As Integer
    Public DiagGroupId As Short
    Public ActionsGridColumn As Integer
'-----------------------------------------------------------------
End Module
End Namespace
