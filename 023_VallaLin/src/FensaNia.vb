' Holds a SyneBex connection to a node and keeps a chain of operation names as an ordered list.
' Creating IxraDex pings the address once with a 500 ms timeout, swallowing any exception, before
' building the SyneBex object. Closing returns LiberaClientEChiudiServer's result and clears
' Connected; Dispose then releases and drops that object, so closing must come first.
Imports System.Net.NetworkInformation

Public Class IxraDex
    Implements IDisposable

    Public Property Connected As Boolean = False
    Public ECTCommObj As SyneBex
    Dim disposed As Boolean = False

    Public Sub New(ip As String, debugfile As Boolean)
        Try
            Using pingSender As New Ping()
                Dim status As IPStatus = pingSender.Send(ip, 500).Status
            End Using
        Catch
        End Try
        ECTCommObj = New SyneBex(ip, debugfile)
    End Sub
    
    Public Function CloseCommunicationWithTheNode() As Boolean
        ' Throws if called after Dispose, because ECTCommObj is Nothing by then.
        Dim a = ECTCommObj.LiberaClientEChiudiServer

        Connected = False

        Return a
    End Function

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated calls return here, so ECTCommObj is disposed only once.
        If disposed Then Exit Sub

        ECTCommObj.Dispose()
        ECTCommObj = Nothing

        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
End Class

Public Class OperationBackgroundClass

    Dim Operations As New List(Of String)

    Public Sub Reset()
        Operations.Clear()
    End Sub
    Public Sub Initialize(operation As String)
        Operations.Clear()
        Operations.Add(operation)
    End Sub
    Public Sub AddOperation(operation As String)
        Operations.Add(operation)
    End Sub
    Public Sub ClearOperations(operation As String)
        ' Removes only the first matching entry; a name that is not in the list leaves it
        ' unchanged.
        Operations.Remove(operation)
    End Sub
    Public Sub RemoveLastOperation()
        If Operations.Count > 0 Then
            ' Drops the newest entry, so "a","b" becomes "a"; an empty list is left as it is.
            Operations.RemoveAt(Operations.Count - 1)
        End If
    End Sub

    Public Overloads Function ToString() As String
        Dim s As String = ""
        For Each OP In Operations
            s += OP + " -> "
        Next

        ' Only the final literal separator is removed:
        ' "a","b" gives "a -> b", and an operation ending in '>' keeps it.
        If s.EndsWith(" -> ") Then s = s.Substring(0, s.Length - 4)
        Return s
    End Function

End Class
