' Checks reachability of a host by ICMP ping and looks up which proxy the system default settings
' would use for an address. The proxy helpers signal failure through the ByRef errore flag and
' return an empty host or port 0 instead of throwing.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text

Public Module NetworkModule

   Public Function VerificaSeIPRaggiungibile(ByVal ippolo As String, ByVal timeout As Integer) As Boolean
      Dim pingSender As New Ping()
      Dim options As New PingOptions()

      If ippolo = "127.0.0.1" Then
         VerificaSeIPRaggiungibile = True
         pingSender.Dispose()
         Exit Function
      End If

      ' Create a buffer of 32 bytes of data to be transmitted.
      options.DontFragment = True
      Dim data As String = "aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa"
      Dim buffer As Byte() = Encoding.ASCII.GetBytes(data)
      Try
         Dim reply As PingReply = pingSender.Send(ippolo, timeout, buffer, options)

         ' Any status other than Success yields False, and so does any exception from Send, such
         ' as a host name that cannot be resolved.
         VerificaSeIPRaggiungibile = (reply.Status = IPStatus.Success)
      Catch ex As Exception
         VerificaSeIPRaggiungibile = False
      Finally
         pingSender.Dispose()
      End Try

   End Function
   Public Function GetProxyServerName(ByVal indirizzo As String, ByRef errore As Boolean) As String
      errore = False
      Try
         GetProxyServerName = WebRequest.DefaultWebProxy.GetProxy(New Uri(indirizzo)).Host
      Catch ex As Exception
         errore = True
         GetProxyServerName = ""
      End Try

   End Function

   Public Function GetProxyServerPort(ByVal indirizzo As String, ByRef errore As Boolean) As Integer
      errore = False

      Try
         GetProxyServerPort = WebRequest.DefaultWebProxy.GetProxy(New Uri(indirizzo)).Port
      Catch ex As Exception
         errore = True
         GetProxyServerPort = 0
      End Try
   End Function

End Module
