' Provides a pass-through server channel sink and the provider that builds it, so it can sit in a
' remoting sink chain. The provider asks its Next provider for a sink and wraps it in a
' ForwardingServerChannelSink. The sink pushes itself on the stack and hands each request to that
' wrapped sink. In StartRemotingServer this provider is set as Next of the binary server formatter
' provider.
Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Net.Sockets

Namespace RemotingChannelSinks
Class ForwardingServerChannelSink
    Inherits BaseChannelObjectWithProperties
    Implements IServerChannelSink

    Private _nextSink As IServerChannelSink

    Public Sub New(nextSinkValueIn As IServerChannelSink)
        _nextSink = nextSinkValueIn
    End Sub

    Public Overrides ReadOnly Property Properties As System.Collections.IDictionary Implements IServerChannelSink.Properties
        Get
            Return MyBase.Properties
        End Get
    End Property

    Public Sub AsyncProcessResponse(sinkStack As IServerResponseChannelSinkStack, state As Object, msg As System.Runtime.Remoting.Messaging.IMessage, headers As ITransportHeaders, stream As Stream) Implements IServerChannelSink.AsyncProcessResponse
        ' Passes the response on down the stack without changes.
        sinkStack.AsyncProcessResponse(msg, headers, stream)
    End Sub

    Public Function GetResponseStream(sinkStack As IServerResponseChannelSinkStack, state As Object, msg As System.Runtime.Remoting.Messaging.IMessage, headers As ITransportHeaders) As Stream Implements IServerChannelSink.GetResponseStream
        ' Returning Nothing lets the caller create the response stream itself.
        Return Nothing
    End Function

    Public ReadOnly Property NextChannelSink As IServerChannelSink Implements IServerChannelSink.NextChannelSink
        Get
            Return _nextSink
        End Get
    End Property

    ''' <summary>
    ''' Pushing Me before delegating registers this sink for the response path. When the reply is
    ''' sent asynchronously, AsyncProcessResponse is then called on this sink with a state of
    ''' Nothing.
    ''' </summary>
    Public Function ProcessMessage(sinkStack As IServerChannelSinkStack, requestMsg As System.Runtime.Remoting.Messaging.IMessage, requestHeaders As ITransportHeaders, requestStream As Stream, ByRef responseMsg As System.Runtime.Remoting.Messaging.IMessage, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) As ServerProcessing Implements IServerChannelSink.ProcessMessage

        sinkStack.Push(Me, Nothing)
        ' invoke the sink chain

        ProcessMessage = _nextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, responseMsg, responseHeaders, responseStream)

    End Function


End Class
End Namespace

Namespace RemotingSinkProviders
' this is a component that build a channel sink
Class ForwardingServerSinkProvider
    Implements IServerChannelSinkProvider


    Private _next As IServerChannelSinkProvider

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Both arguments are ignored. This constructor only allows the provider to be created with
    ''' properties and provider data.
    ''' </summary>
    Public Sub New(ByVal properties As System.Collections.IDictionary, ByVal providerData As System.Collections.ICollection)
    End Sub

    Public Function CreateSink(channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        Dim nextSink As IServerChannelSink
        ' Next must be assigned first; while _next is still Nothing, this call throws.
        nextSink = _next.CreateSink(channel)
        ' Return my custom sink, which links to the rest of the chain
        CreateSink = New RemotingChannelSinks.ForwardingServerChannelSink(nextSink)

    End Function

    Public Property [Next]() As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
        Get
            Return _next
        End Get
        Set(ByVal Value As IServerChannelSinkProvider)
            _next = Value
        End Set
    End Property

    Public Sub GetChannelData(channelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData

    End Sub

End Class
End Namespace
