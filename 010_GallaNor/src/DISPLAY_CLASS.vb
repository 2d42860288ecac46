' Holds an Exists flag and a Minimum and Maximum display value, which only code in the assembly
' can set.
Option Strict On
Public Class DISPLAY_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Both limits start at 0 and the setters accept any Double, so the code keeps no ordering
    ''' between Minimum and Maximum and callers must maintain it.
    ''' </summary>
    Private dMinimum As Double = 0
    Private dMaximum As Double = 0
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
    Public Property Minimum() As Double
        Get
            Return Me.dMinimum
        End Get
        Friend Set(ByVal dMinimum As Double)
            Me.dMinimum = dMinimum
        End Set
    End Property
    Public Property Maximum() As Double
        Get
            Return Me.dMaximum
        End Get
        Friend Set(ByVal dMaximum As Double)
            Me.dMaximum = dMaximum
        End Set
    End Property
#End Region ' Properties

End Class
