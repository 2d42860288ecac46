' Stores an Exists flag and a unit string, readable by any caller and set only through Friend
' setters.
Option Strict On
Public Class UNIT_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Starts empty rather than Nothing, so Unit returns an empty string until it is assigned.
    ''' </summary>
    Private sUnit As String = ""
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
    Public Property Unit() As String
        Get
            Return Me.sUnit
        End Get
        Friend Set(ByVal sUnit As String)
            Me.sUnit = sUnit
        End Set
    End Property
#End Region ' Properties

End Class
