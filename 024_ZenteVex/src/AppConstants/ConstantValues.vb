Namespace AppConstants
Friend Module ConstantValues
    '-----------------------------------------------------------------
    Public DefaultTitle As String
    ''' <summary>
    ''' These four codes hold the consecutive values 0 to 3 but are writable fields, so any code can
    ''' reassign them.
    ''' </summary>
    Public FirstCode As Integer = 0
    Public SecondCode As Integer = 1
    Public ThirdCode As Integer = 2
    Public FourthCode As Integer = 3
    Public LabelText As String
    Public DefaultCount As Integer
    Public PendingCount As Integer
    Public ShortCode As Short
    Public MaxCount As Integer
'-----------------------------------------------------------------
End Module
End Namespace
