' Describes a structure through Exists, Valid, IsArray and UseMaxSize flags and two byte counts,
' NByteSinglevalue and NByte. Every property can be read by any caller and set through a Friend
' setter. No setter derives one value from another, so code in the assembly that fills this object
' must keep the flags and counts consistent itself.
Option Strict On
Public Class STRUCTURE_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Has no initializer, so it starts False like the other flags.
    ''' </summary>
    Private bValid As Boolean
    Private bIsArray As Boolean = False
    Private bUseMaxSize As Boolean = False
    ''' <summary>
    ''' Both byte counts start at 0 and accept any Integer. Neither is computed from the other or
    ''' from IsArray, so a change to one does not update the other.
    ''' </summary>
    Private iNByteSinglevalue As Integer = 0
    Private iNByte As Integer = 0
#End Region ' Fields
#Region "Properties"
    Public Property Exists() As Boolean
        Get
            Return Me.bExists
        End Get
        Friend Set(ByVal bExists As Boolean)
            Me.bExists = bExists
        End Set
    End Property
    Public Property Valid() As Boolean
        Get
            Return Me.bValid
        End Get
        Friend Set(ByVal bValid As Boolean)
            Me.bValid = bValid
        End Set
    End Property
    Public Property IsArray() As Boolean
        Get
            Return Me.bIsArray
        End Get
        Friend Set(ByVal bIsArray As Boolean)
            Me.bIsArray = bIsArray
        End Set
    End Property

    Public Property UseMaxSize() As Boolean
        Get
            Return Me.bUseMaxSize
        End Get
        Friend Set(ByVal bUseMaxSize As Boolean)
            Me.bUseMaxSize = bUseMaxSize
        End Set
    End Property
    Public Property NByteSinglevalue() As Integer
        Get
            Return Me.iNByteSinglevalue
        End Get
        Friend Set(ByVal iNByteSinglevalue As Integer)
            Me.iNByteSinglevalue = iNByteSinglevalue
        End Set
    End Property

    Public Property NByte() As Integer
        Get
            Return Me.iNByte
        End Get
        Friend Set(ByVal iNByte As Integer)
            Me.iNByte = iNByte
        End Set
    End Property
#End Region ' Properties
End Class
