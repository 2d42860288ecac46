''' <summary>
''' Holds one Friend procedure whose body is empty, so calling it has no effect.
''' </summary>
Module Module1
    Friend Sub DoNothing()

    End Sub
End Module
