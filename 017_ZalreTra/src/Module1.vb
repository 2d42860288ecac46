''' <summary>
''' The entry point has an empty Main, so running the program does nothing.
''' </summary>
Module Module1

    Sub Main()


    End Sub

End Module
