''' <summary>
''' Holds the manufacturer name as a public string constant.
''' </summary>
Public Class Manufacturer
    Public Const Name = "Example Devices Co"
End Class
