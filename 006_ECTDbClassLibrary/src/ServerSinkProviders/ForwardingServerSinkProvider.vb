' Server channel sink provider that wraps whatever sink the next provider creates in a
' ForwardingServerChannelSink. Both constructors ignore their arguments, and the Next property is
' the only state it keeps.
Imports System.Runtime.Remoting.Channels

Namespace ServerSinkProviders
Friend Class ForwardingServerSinkProvider
    Implements IServerChannelSinkProvider

    Private m_NextProvider As IServerChannelSinkProvider

    Public Sub New()
    End Sub

    Public Sub New(ByVal properties As IDictionary, ByVal providerData As ICollection)
    End Sub

    Public Function CreateSink(ByVal channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        ' Asks the next provider for its sink first, so Next must be set before the channel calls
        ' this method; otherwise m_NextProvider is Nothing when it is dereferenced.
        Return New ServerSinkWrappers.ForwardingServerChannelSink(m_NextProvider.CreateSink(channel))
    End Function

    Public Property [Next]() As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
        Get
            Return m_NextProvider
        End Get
        Set(value As IServerChannelSinkProvider)
            m_NextProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Contributes no channel data.
    ''' </summary>
    Public Sub GetChannelData(ByVal channelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData
    End Sub

End Class
End Namespace
