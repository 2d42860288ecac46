Namespace MelriZa
Partial Public Class frmMDI
    ''' <summary>The serial port of the external knob box.</summary>
    Public Function GetPotSerialPort() As System.IO.Ports.SerialPort
        Return SerialPortPot
    End Function

    Public Function GetSuperTooltipProvider() As DevComponents.DotNetBar.SuperTooltip
        Return SuperTooltip1
    End Function

    ''' <summary>
    ''' The background reader of the shared device variables (RefreshDeviceLists), the one worker
    ''' the connection check, the refresh and the list synchronisation wait for.
    ''' </summary>
    Public Function GetSyncWorker() As System.ComponentModel.BackgroundWorker
        Return DataListBackgroundReader
    End Function

    Public Function GetRefreshWorker() As System.ComponentModel.BackgroundWorker
        Return DataListBackgroundReader
    End Function

    Public Function GetConnectionWorker() As System.ComponentModel.BackgroundWorker
        Return DataListBackgroundReader
    End Function

    ''' <summary>The poll loop's timer (device reads and writes).</summary>
    Public Function GetDeviceTimer() As Timer
        Return ZenmeRix.MainModule.PollTimer
    End Function

    Public ReadOnly Property CommunicationTimer As Timer
        Get
            Return ZenmeRix.MainModule.PollTimer
        End Get
    End Property

    ''' <summary>The close request of the main menu starts the timer that closes this window.</summary>
    Public ReadOnly Property CloseMenuButton As Timer
        Get
            Return EndTimer
        End Get
    End Property
End Class
End Namespace
