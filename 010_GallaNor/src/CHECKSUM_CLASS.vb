' Stores an Exists flag and a checksum type as a plain Integer, readable by any caller and set
' through Friend setters.
Option Strict On
Public Class CHECKSUM_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' A plain Integer that starts at 0, with no enum or range check on the values stored.
    ''' </summary>
    Private iChecksumType As Integer = 0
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
    Public Property ChecksumType() As Integer
        Get
            Return Me.iChecksumType
        End Get
        Friend Set(ByVal iChecksumType As Integer)
            Me.iChecksumType = iChecksumType
        End Set
    End Property
#End Region ' Properties
End Class
