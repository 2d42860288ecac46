Imports System.IO

Namespace ZenteVex
''' <summary>
''' Silences a watcher for the lifetime of a Using block. Dispose turns events back on with a fixed
''' filter set, not the filter the watcher had before.
''' </summary>
Public Class FileSystemWatcherDisabling
    Implements IDisposable

    ' Flag for already disposed
    Private disposedValue As Boolean       ' To detect redundant calls

    Private watcher As FileSystemWatcher

    '-----------------------------------------------------------------
    Public Sub New(ByVal in_fileSystemWatcher As FileSystemWatcher)

        watcher = in_fileSystemWatcher

        Try

            '*** Check if the file system watcher path exists
            If Not System.IO.Directory.Exists(watcher.Path) Then
                ' Enabling events on a missing folder throws, so the watcher is pointed at the
                ' first existing drive root. This lets Dispose turn events back on.
                Dim in_drive() As IO.DriveInfo = IO.DriveInfo.GetDrives
                For Each singleDrive As IO.DriveInfo In in_drive
                    If System.IO.Directory.Exists(singleDrive.Name) Then
                        Try
                            watcher.Path = singleDrive.Name
                            Exit For
                        Catch
                        End Try
                    End If
                Next singleDrive
            End If

            '*** Set the child order because intensive polling disk activity
            Dim spWatch As Stopwatch = New Stopwatch()
            spWatch.Start()

            ' This runs at least once and repeats only while events still read as enabled, for at
            ' most 3000 ms. Errors here are swallowed.
            Do
                watcher.NotifyFilter = CType(0, System.IO.NotifyFilters)
                watcher.EnableRaisingEvents = False
            Loop While watcher.EnableRaisingEvents And spWatch.ElapsedMilliseconds < 3000

            spWatch.Stop()

        Catch ex As Exception
        End Try

    End Sub

    ' IDisposable implementation
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The filter becomes DirectoryName, FileName and LastWrite whatever it was when
                ' the watcher was passed in. This runs only on the first Dispose call.
                watcher.NotifyFilter = IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.FileName Or IO.NotifyFilters.LastWrite
                watcher.EnableRaisingEvents = True
            End If
            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call the private Dispose(true) method and tell the GC 
        ' not to bother calling the Finalise method as we have 
        ' freed up our resources ourselves
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
