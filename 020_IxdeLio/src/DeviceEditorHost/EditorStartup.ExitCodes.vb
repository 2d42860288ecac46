Imports ECTDbClassLibrary.IxdeLioSharedEnumsModule

Namespace DeviceEditorHost
''' <summary>
''' The exit code under the names the editor's code sets it by: ExitCode before an early exit,
''' ExitCodeAfterClosing and MyClassEnd before the form closes, Stack_ExitCode when the closed form
''' ends the process.
''' </summary>
Partial Module EditorStartup

    ''' <summary>
    ''' The code a second instance ends with: it does nothing and stops.
    ''' </summary>
    Public Const ApplicationAlreadyExistCode As Integer = IxdeLioExitCode.OkAndStop

    Public Property ExitCode As IxdeLioExitCode
        Get
            Return ApplicationExitCode
        End Get
        Set(value As IxdeLioExitCode)
            ApplicationExitCode = value
        End Set
    End Property

    Public Property ExitCodeAfterClosing As IxdeLioExitCode
        Get
            Return ApplicationExitCode
        End Get
        Set(value As IxdeLioExitCode)
            ApplicationExitCode = value
        End Set
    End Property

    Public Property MyClassEnd As IxdeLioExitCode
        Get
            Return ApplicationExitCode
        End Get
        Set(value As IxdeLioExitCode)
            ApplicationExitCode = value
        End Set
    End Property

    Public ReadOnly Property Stack_ExitCode As IxdeLioExitCode
        Get
            Return ApplicationExitCode
        End Get
    End Property
End Module
End Namespace
