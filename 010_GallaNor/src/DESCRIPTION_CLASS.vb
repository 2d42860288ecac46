' Holds an Exists flag and a fixed set of description strings, reached by index through a default
' property.
Option Strict On
Public Class DESCRIPTION_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' An upper bound of 10 gives eleven slots, indices 0 to 10, and each slot stays Nothing until
    ''' assigned. Index 11 or -1 throws IndexOutOfRangeException.
    ''' </summary>
    Private sDescription(10) As String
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
    ''' <summary>
    ''' Because this property is Default, desc(2) reads sDescription(2) directly.
    ''' </summary>
    Default Public Property Description(ByVal index As Integer) As String
        Get
            Return Me.sDescription(index)
        End Get
        Friend Set(ByVal sDescription As String)
            Me.sDescription(index) = sDescription
        End Set
    End Property ' sDescription
#End Region ' Properties

End Class
