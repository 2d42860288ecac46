' Declares a module whose only member, DoNothing, has an empty body.
Option Explicit On
Option Strict On
Module Module1

    Friend Sub DoNothing()

    End Sub

End Module
