' Holds an Exists flag, a notes string and a Truncated flag, readable by any caller and set
' through Friend setters.
Option Strict On
Public Class NOTES_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Starts as an empty string; the setter stores whatever text it receives, with no length limit
    ''' applied here.
    ''' </summary>
    Private sNotes As String = ""
    ''' <summary>
    ''' Has no initializer, so Visual Basic starts it at False.
    ''' </summary>
    Private bTruncated As Boolean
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
    Public Property Notes() As String
        Get
            Return Me.sNotes
        End Get
        Friend Set(ByVal sNotes As String)
            Me.sNotes = sNotes
        End Set
    End Property
    Public Property Truncated() As Boolean
        Get
            Return Me.bTruncated
        End Get
        Friend Set(ByVal bTruncated As Boolean)
            Me.bTruncated = bTruncated
        End Set
    End Property
#End Region ' Properties

End Class
