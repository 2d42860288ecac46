' Pass-through server channel sink. It pushes itself onto the sink stack and hands each request
' unchanged to the wrapped sink, returning that sink's result and outputs. On the asynchronous
' path it passes the response back down the stack untouched, and it never supplies a response
' stream of its own.
Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

Namespace ServerSinkWrappers
Friend Class ForwardingServerChannelSink
    Inherits BaseChannelObjectWithProperties
    Implements IServerChannelSink

    Private m_NextSink As IServerChannelSink

    ''' <summary>
    ''' The wrapped sink is the one created by the next provider in
    ''' ForwardingServerSinkProvider.CreateSink.
    ''' </summary>
    Public Sub New(ByVal nextSink As IServerChannelSink)
        m_NextSink = nextSink
    End Sub

    ''' <summary>
    ''' Adds no properties of its own and exposes the base class dictionary.
    ''' </summary>
    Public Overrides ReadOnly Property Properties() As IDictionary Implements IServerChannelSink.Properties
        Get
            Return MyBase.Properties
        End Get
    End Property

    ''' <summary>
    ''' Called only because ProcessMessage pushed this sink. It forwards the asynchronous response
    ''' without change.
    ''' </summary>
    Public Sub AsyncProcessResponse(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IServerChannelSink.AsyncProcessResponse
        sinkStack.AsyncProcessResponse(msg, headers, stream)
    End Sub

    Public Function GetResponseStream(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders) As Stream Implements IServerChannelSink.GetResponseStream
        ' Returning Nothing tells the channel that this sink supplies no stream, so another sink
        ' or the transport has to provide one.
        Return Nothing
    End Function

    Public ReadOnly Property NextChannelSink() As IServerChannelSink Implements IServerChannelSink.NextChannelSink
        Get
            Return m_NextSink
        End Get
    End Property

    Public Function ProcessMessage(ByVal sinkStack As IServerChannelSinkStack, ByVal requestMsg As IMessage, ByVal requestHeaders As ITransportHeaders, ByVal requestStream As Stream, ByRef responseMsg As IMessage, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) As ServerProcessing Implements IServerChannelSink.ProcessMessage
        ' Pushing with Nothing as state registers this sink to receive AsyncProcessResponse when
        ' the request completes asynchronously.
        sinkStack.Push(Me, Nothing)
        ' The ByRef response arguments are filled in by the next sink and reach the caller
        ' unchanged.
        Return m_NextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, responseMsg, responseHeaders, responseStream)
    End Function

End Class
End Namespace
