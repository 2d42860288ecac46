''' <summary>
''' Holds a single shared method that accepts no arguments and performs no work.
''' </summary>
Friend Class Module1

    Friend Shared Sub DoNothing()
    End Sub

End Class
