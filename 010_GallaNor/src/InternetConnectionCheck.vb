' Asks WinINet whether the machine reports an internet connection and returns the call's Boolean
' result. The connection-type flags it fills in are not inspected.
Imports System.Runtime.InteropServices

Public Class InternetConnectionCheck

    ''' <summary>
    ''' Bit values the API ORs together, e.g. LAN plus proxy gives 6.
    ''' </summary>
    <System.Flags()>
    Enum InternetConnectionState As Integer
        INTERNET_CONNECTION_MODEM = &H1
        INTERNET_CONNECTION_LAN = &H2
        INTERNET_CONNECTION_PROXY = &H4
        INTERNET_RAS_INSTALLED = &H10
        INTERNET_CONNECTION_OFFLINE = &H20
        INTERNET_CONNECTION_CONFIGURED = &H40
    End Enum

    <DllImport("WININET", CharSet:=CharSet.Auto)>
    Private Shared Function InternetGetConnectedState(ByRef Flags As InternetConnectionState, ByVal dwReserved As Integer) As Boolean
    End Function

    Public Shared Function IsInternetConnected() As Boolean
        Dim flags As InternetConnectionState = 0
        Try
            If InternetGetConnectedState(flags, 0) Then Return True Else Return False
        Catch ex As Exception
            Throw ex
        Finally
            flags = 0
        End Try
    End Function
End Class
