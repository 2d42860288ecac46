Imports System.Security.Cryptography

''' <summary>
''' Key store of the protection library. The product's key material is not part of this code: each
''' index gets key material drawn at random once per process, so nothing written down can match it.
''' </summary>
Public NotInheritable Class SK
    Private Shared ReadOnly keys As New Dictionary(Of UInt16, Byte())

    ''' <summary>Fills buffer (101 bytes for the callers) with the key material of index.</summary>
    Public Shared Sub Eiw(ByVal index As UInt16, ByRef buffer As Byte())
        SyncLock keys
            If Not keys.ContainsKey(index) Then
                Dim material(100) As Byte
                Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                    rng.GetBytes(material)
                End Using
                ' Printable ASCII, because the callers read the key as ASCII text.
                For i As Integer = 0 To material.Length - 1
                    material(i) = CByte(33 + material(i) Mod 94)
                Next
                keys(index) = material
            End If
            If buffer Is Nothing OrElse buffer.Length < keys(index).Length Then ReDim buffer(keys(index).Length - 1)
            Array.Copy(keys(index), buffer, keys(index).Length)
        End SyncLock
    End Sub
End Class
