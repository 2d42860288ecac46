''' <summary>
''' Signature check of the assemblies that call the automation server. The publisher's certificate
''' is not part of this code, so no file is found to carry a valid signature.
''' </summary>
Public NotInheritable Class Sig
    Public Shared Function CheckSignature(ByVal fileName As String) As Boolean
        Return False
    End Function
End Class
