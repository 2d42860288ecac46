Namespace BitSequenceConversion
Partial Module BitSequenceHelper
    ''' <summary>
    ''' Outcome of one polling pass over a device's channels.
    ''' </summary>
    Public Enum ReadResult
        INDEFINITO = 0
        COMMID_NON_ESEGUITO = 1
        COMMID_PARZIALMENTE_ESEGUITO = 2
        COMMID_COMPLETAMENTE_ESEGUITO = 3
    End Enum

    ''' <summary>
    ''' Where one device's channels stand in the polling lists: its first and last variable
    ''' locations (FirstIndex, SecondIndex), how many columns it has (ThirdIndex), its base CAN id,
    ''' mask and protocol version (FourthIndex, FifthIndex, Flag). A value type: callers change a
    ''' copy and write it back into the dictionary.
    ''' </summary>
    Public Structure DeviceCacheEntry
        Public FirstIndex As Integer
        Public SecondIndex As Integer
        Public ThirdIndex As Long
        Public FourthIndex As Integer
        Public FifthIndex As Integer
        Public Flag As Byte
        Public IsEnabled As Boolean
    End Structure

    ''' <summary>
    ''' One polled byte: the address it was read from (Stamp) and its value (Kind).
    ''' </summary>
    Public Structure ChannelSlot
        Public Stamp As ULong
        Public Kind As Byte
    End Structure

    ''' <summary>
    ''' A cached address entry of one of the four address categories.
    ''' </summary>
    Public Structure AddressCacheEntry
        Public Key As String
        Public Value As String
        Public Order As Integer
        Public Stamp As ULong
        Public IsEnabled As Boolean
    End Structure
End Module
End Namespace
