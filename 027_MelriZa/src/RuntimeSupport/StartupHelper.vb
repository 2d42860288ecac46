Namespace RuntimeSupport
''' <summary>
''' What the program's window-message listener needs before its window exists: the suite's
''' registered window messages (WM_ECTDN_*), which its WndProc compares against.
''' </summary>
Module StartupHelper
    Private _initialized As Boolean

    Public Sub EnsureInitialized()
        If _initialized Then Exit Sub
        GallaNor.CommonModuleAC.Register_WM_ECTDN_x()
        _initialized = True
    End Sub
End Module
End Namespace
