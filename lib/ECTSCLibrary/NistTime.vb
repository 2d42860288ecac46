Imports System.Net.Sockets

''' <summary>Time from the NIST daytime service (RFC 867 on port 13, "JJJJJ YR-MO-DA HH:MM:SS ...").</summary>
Public NotInheritable Class NistTime
    Public Shared Server As String = "time.nist.gov"

    ''' <summary>Returns the NIST time in UTC, or utcNow when the service does not answer.</summary>
    Public Shared Function GetNistTime(ByVal utcNow As DateTime, ByRef q As Integer) As DateTime
        Try
            Using client As New TcpClient()
                If Not client.ConnectAsync(Server, 13).Wait(3000) Then Return utcNow
                client.ReceiveTimeout = 3000
                Using reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                    Dim parts As String() = reader.ReadToEnd().Trim().Split(" "c)
                    Return DateTime.ParseExact("20" & parts(1) & " " & parts(2), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch
            Return utcNow
        End Try
    End Function
End Class
