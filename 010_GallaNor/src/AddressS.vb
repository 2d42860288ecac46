''' <summary>
''' An address in the device memory (64 bit) together with whether it is valid. Initialize clears it
''' (0, not valid); SetAddress sets the value and makes it valid; SetOK sets the validity alone.
''' </summary>
<Serializable()>
Public Class AddressS
    Implements ICloneable

    ''' <summary>Where an address lives (the requested location of a device map).</summary>
    Public Enum Locations As Byte
        NotDefined = 0
    End Enum

    Private addressValue As UInt64
    Private valid As Boolean

    Public Sub Initialize()
        addressValue = 0
        valid = False
    End Sub

    Public Sub SetAddress(ByVal value As UInt64)
        addressValue = value
        valid = True
    End Sub

    Public Sub SetOK(ByVal value As Boolean)
        valid = value
    End Sub

    Public Function IsOK() As Boolean
        Return valid
    End Function

    Public ReadOnly Property ReadOnlyAddressValue() As UInt64
        Get
            Return addressValue
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
End Class
