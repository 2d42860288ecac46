Imports System.Windows.Forms

''' <summary>
''' Stands in for the outside licence validator (LicenseValidator) that FensaVo's ProCustom calls.
''' The validator's licence format and keys are not here: no licence file is ever found valid.
''' </summary>
Public Class LicenseValidator
    Private ReadOnly productType As Integer
    Private ReadOnly productCode As String

    Public Sub New(ByVal productType As Integer, ByVal productCode As String, ByVal publicKey As String, ByVal productId As String, ByVal includeHardware As Boolean)
        Me.productType = productType
        Me.productCode = productCode
    End Sub

    ''' <summary>Always False: no licence is valid here; permissions stay empty.</summary>
    Public Function LicExistsAndIsValid(ByVal licenseFile As String, ByRef licenseCode As String, ByRef permissions As String, ByRef nistDate As Date) As Boolean
        permissions = ""
        Return False
    End Function

    ''' <summary>Lets the user pick a .lic file; True with its path when one was chosen.</summary>
    Public Function BrowseForANewLicFile(ByRef licenseFile As String, ByRef licenseCode As String, ByRef permissions As String, ByRef nistDate As Date) As Boolean
        Using dialog As New OpenFileDialog With {.Filter = "License files (*.lic)|*.lic", .Title = productCode}
            If dialog.ShowDialog() <> DialogResult.OK Then Return False
            licenseFile = dialog.FileName
            Return True
        End Using
    End Function

    Public Function TranslateText(ByVal text As String) As String
        Return text
    End Function

    ''' <summary>The machine's fingerprint: its name and processor count.</summary>
    Public Function GetFingerPrint() As String
        Return Environment.MachineName & "-" & Environment.ProcessorCount.ToString()
    End Function
End Class
