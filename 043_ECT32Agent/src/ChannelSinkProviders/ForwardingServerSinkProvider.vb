' Supplies server channel sinks that each wrap the sink built by the next provider, so a
' ForwardingServerSink sits in front of the downstream sinks of every channel this provider
' builds.
Imports ChannelSinks

Imports System.Runtime.Remoting.Channels

Namespace ChannelSinkProviders

Class ForwardingServerSinkProvider : Implements IServerChannelSinkProvider
    Private nextProvider As IServerChannelSinkProvider
    Public Function CreateSink(ByVal channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        ' Next must be set before CreateSink runs, because the wrapped sink comes from
        ' nextProvider.
        Return New ForwardingServerSink(nextProvider.CreateSink(channel))
    End Function

    Public Property [Next]() As System.Runtime.Remoting.Channels.IServerChannelSinkProvider Implements System.Runtime.Remoting.Channels.IServerChannelSinkProvider.Next
        Get
            Return nextProvider
        End Get
        Set(ByVal Value As IServerChannelSinkProvider)
            nextProvider = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds no channel data.
    ''' </summary>
    Public Sub GetChannelData(ByVal channelData As IChannelDataStore) Implements System.Runtime.Remoting.Channels.IServerChannelSinkProvider.GetChannelData

    End Sub
End Class

End Namespace
