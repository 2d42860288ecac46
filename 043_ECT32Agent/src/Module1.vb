''' <summary>
''' Holds a single shared method with an empty body.
''' </summary>
Friend Class Module1

    Friend Shared Sub Reserved()

    End Sub

End Class
