Imports LandaVik.LorneNex
Imports GallaNor

''' <summary>
''' Where the variable of a display control lives in the device and how many bytes it has.
''' VarSource says how the address is found (static-table index or factory name) and keeps the
''' address and sizes found, one set for on-line use (True) and one for off-line use (False).
''' </summary>
Public Class MyVarAddressAndSize
    Implements ICloneable

    Public VarSource As New VariableSource

    Public Class VariableSource
        Implements ICloneable

        Public Type As AddressType
        Public StaticTableIndex As Integer
        Public FactoryName As String

        Private Addresses() As AddressS
        Private DesignedSizes() As Integer
        Private CustomSizes() As Integer

        Public Sub New()
            Initialize()
        End Sub

        ''' <summary>Two sources are the same when they name the same variable the same way (the
        ''' found addresses and sizes follow from that).</summary>
        Public Shared Operator =(ByVal a As VariableSource, ByVal b As VariableSource) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.Type = b.Type AndAlso a.StaticTableIndex = b.StaticTableIndex AndAlso a.FactoryName = b.FactoryName
        End Operator
        Public Shared Operator <>(ByVal a As VariableSource, ByVal b As VariableSource) As Boolean
            Return Not (a = b)
        End Operator

        Public Sub Initialize()
            Type = AddressType.UnKnown
            StaticTableIndex = -1
            FactoryName = ""
            Addresses = New AddressS() {New AddressS, New AddressS}
            DesignedSizes = New Integer(1) {}
            CustomSizes = New Integer(1) {}
        End Sub

        Public Property FullAddressProperty(ByVal online As Boolean) As AddressS
            Get
                Return Addresses(If(online, 1, 0))
            End Get
            Set(value As AddressS)
                Addresses(If(online, 1, 0)) = value
            End Set
        End Property

        ''' <summary>The size of the variable as the device describes it.</summary>
        Public Property VariableDesignedSize(ByVal online As Boolean) As Integer
            Get
                Return DesignedSizes(If(online, 1, 0))
            End Get
            Set(value As Integer)
                DesignedSizes(If(online, 1, 0)) = value
            End Set
        End Property

        ''' <summary>The size the control reads and shows.</summary>
        Public Property CustomSize(ByVal online As Boolean) As Integer
            Get
                Return CustomSizes(If(online, 1, 0))
            End Get
            Set(value As Integer)
                CustomSizes(If(online, 1, 0)) = value
            End Set
        End Property

        ''' <summary>True when the source names no variable, so there is nothing to read.</summary>
        ''' <summary>For a calibration variable, its byte offset in the calibration table.</summary>
        Public CalibrationOffset As Long
        Public Function Illeggibile() As Boolean
            Return Type = AddressType.UnKnown
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As VariableSource = DirectCast(MemberwiseClone(), VariableSource)
            copy.Addresses = New AddressS() {DirectCast(Addresses(0).Clone, AddressS), DirectCast(Addresses(1).Clone, AddressS)}
            copy.DesignedSizes = DirectCast(DesignedSizes.Clone, Integer())
            copy.CustomSizes = DirectCast(CustomSizes.Clone, Integer())
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' Finds the address and size again through the communication object: by static-table index
    ''' or, for a factory name, by the device's variable map. A size the control has not chosen
    ''' follows the size found. When nothing is found the address is left not valid.
    ''' </summary>
    Public Sub RicalcolaIndirizzoASize(ByVal comm As SyneBex, ByVal DeviceName As String, ByVal online As Boolean)
        Dim riferimento As String
        Select Case VarSource.Type
            Case AddressType.StaticTable
                riferimento = CStr(VarSource.StaticTableIndex)
            Case AddressType.FactoryNameInDb
                riferimento = VarSource.FactoryName
            Case Else
                Exit Sub
        End Select
        Dim found As New AddressS
        Dim nbyte As Integer
        If comm.SCO_get_indirizzo_reale_da_Riferimento(online, DeviceName, riferimento, found, nbyte) AndAlso found.IsOK Then
            VarSource.FullAddressProperty(online).SetAddress(found.ReadOnlyAddressValue)
            ' (a size found before, as the ECU's table said then, is not one the control chose)
            If VarSource.CustomSize(online) <= 0 OrElse VarSource.CustomSize(online) = VarSource.VariableDesignedSize(online) Then VarSource.CustomSize(online) = nbyte
            VarSource.VariableDesignedSize(online) = nbyte
        Else
            VarSource.FullAddressProperty(online).Initialize()
        End If
    End Sub

    ''' <summary>The address found for on-line (True) or off-line use is valid.</summary>
    Public Function AddressIsOk(ByVal online As Boolean) As Boolean
        Return VarSource.FullAddressProperty(online).IsOK
    End Function
    ''' <summary>
    ''' The displays' (027) name of RicalcolaIndirizzoASize (the representation and the extra
    ''' argument they pass change nothing in the search); True when an address was found. The one
    ''' eight-argument call passes an empty name suffix and no offset, the defaults here.
    ''' </summary>
    Public Function CalcolaIndirizzoASize(ByVal comm As SyneBex, ByVal DeviceName As String, ByVal online As Boolean, ByVal representation As Integer, ByVal extra As Integer, Optional ByVal suffix As String = "", Optional ByVal offset As ULong = 0UL, Optional ByVal bitOffset As Integer = 0) As Boolean
        RicalcolaIndirizzoASize(comm, DeviceName, online)
        Return AddressIsOk(online)
    End Function
    ''' <summary>
    ''' The address a memory control's properties name (027 FrmProperties passes the text of its address row):
    ''' "0x..." the address itself, "*n" the ECU's static table entry n, else a variable's factory name.
    ''' </summary>
    Public Function CalcolaIndirizzoASize(ByVal comm As SyneBex, ByVal DeviceName As String, ByVal online As Boolean, ByVal address As String, ByVal extra As Integer) As Boolean
        address = Trim(address)
        If address.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            VarSource.Type = AddressType.Direct
            VarSource.FullAddressProperty(online).SetAddress(LandaVik.StringModule.ValEsa(address))
            Return AddressIsOk(online)
        ElseIf address.StartsWith("*") Then
            VarSource.Type = AddressType.StaticTable
            VarSource.StaticTableIndex = CInt(Val(address.Substring(1)))
        Else
            VarSource.Type = AddressType.FactoryNameInDb
            VarSource.FactoryName = address
        End If
        RicalcolaIndirizzoASize(comm, DeviceName, online)
        Return AddressIsOk(online)
    End Function
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As MyVarAddressAndSize = DirectCast(MemberwiseClone(), MyVarAddressAndSize)
        copy.VarSource = DirectCast(VarSource.Clone, VariableSource)
        Return copy
    End Function
End Class
