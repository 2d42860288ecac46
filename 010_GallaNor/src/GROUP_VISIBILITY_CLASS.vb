' Stores an Exists flag and a Visible flag, both initially False, readable by any caller and set
' only from within the assembly.
Option Strict On
Public Class GROUP_VISIBILITY_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Starts False, so a group reads as not visible until code in the assembly sets this flag.
    ''' </summary>
    Private bVisible As Boolean = False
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
    Public Property Visible() As Boolean
        Get
            Return Me.bVisible
        End Get
        Friend Set(ByVal bVisible As Boolean)
            Me.bVisible = bVisible
        End Set
    End Property
#End Region ' Properties

End Class
