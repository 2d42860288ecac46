' A server channel sink that passes each request unchanged to the next sink and registers itself
' on the sink stack, so the response path returns through it. It produces no response stream of
' its own and leaves the serialization of the reply to other sinks. The provider builds it around
' the sink made by the next provider. That sink is used both for forwarding and for
' NextChannelSink.
Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

Namespace ChannelSinks

Class ForwardingServerSink : Inherits BaseChannelObjectWithProperties
Implements IServerChannelSink

  ''' <summary>
  ''' Set only in the constructor, so ProcessMessage and NextChannelSink always use the same
  ''' downstream sink.
  ''' </summary>
  Private ReadOnly _nextSink As IServerChannelSink

  Public Sub New(ByVal m_NextSink As IServerChannelSink)
    MyBase.New()
    _nextSink = m_NextSink
  End Sub

  Public Overrides ReadOnly Property Properties() As IDictionary Implements IServerChannelSink.Properties
    Get
      Return MyBase.Properties
    End Get
  End Property

  Public Sub AsyncProcessResponse(ByVal inSinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IServerChannelSink.AsyncProcessResponse
    ' Passes the response on to the earlier sinks on the stack without inspecting it.
    inSinkStack.AsyncProcessResponse(msg, headers, stream)
  End Sub

  Public Function GetResponseStream(ByVal inSinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders) As System.IO.Stream Implements System.Runtime.Remoting.Channels.IServerChannelSink.GetResponseStream
    ' Returning Nothing means this sink supplies no stream, and the response stream is allocated
    ' elsewhere.
    Return Nothing
  End Function

  Public ReadOnly Property NextChannelSink() As IServerChannelSink Implements System.Runtime.Remoting.Channels.IServerChannelSink.NextChannelSink
    Get
      Return _nextSink
    End Get
  End Property

  Public Function ProcessMessage(ByVal sinkStack As IServerChannelSinkStack, ByVal requestMsg As IMessage, ByVal requestHeaders As ITransportHeaders, ByVal requestStream As System.IO.Stream, ByRef responseMsg As IMessage, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As System.IO.Stream) As System.Runtime.Remoting.Channels.ServerProcessing Implements System.Runtime.Remoting.Channels.IServerChannelSink.ProcessMessage
    ' Pushing this sink with no state lets AsyncProcessResponse be called on it when the call
    ' completes asynchronously.
    sinkStack.Push(Me, Nothing)

    Return _nextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, responseMsg, responseHeaders, responseStream)
  End Function

End Class

End Namespace
