' Keeps an Exists flag and a fixed set of display identifier strings, read and written by index
' through a default property.
Option Strict On
Public Class DISPLAY_IDENTIFIER_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' An upper bound of 10 allows indices 0 through 10; entries stay Nothing until set, and any
    ''' other index throws IndexOutOfRangeException.
    ''' </summary>
    Private sDisplayIdentifier(10) As String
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
    Default Public Property DisplayIdentifier(ByVal index As Integer) As String
        Get
            Return Me.sDisplayIdentifier(index)
        End Get
        Friend Set(ByVal sDisplayIdentifier As String)
            Me.sDisplayIdentifier(index) = sDisplayIdentifier
        End Set
    End Property ' sDisplayIdentifier
#End Region ' Properties

End Class
