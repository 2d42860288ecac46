Namespace Startup
''' <summary>
''' Runs once, before the main menu's message window is created: registers the suite's shared
''' window messages, so the window knows them from its first message on.
''' </summary>
Module InitTrigger

    Private initialized As Boolean

    Public Sub Initialize()
        If initialized Then Exit Sub
        initialized = True
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
    End Sub

End Module
End Namespace
