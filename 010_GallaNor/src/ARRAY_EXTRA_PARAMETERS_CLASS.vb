' Holds a unit and a minimum and maximum for each of two axes, plus an Exists flag, all readable
' by any caller and set only from within the assembly. Each setter stores its value unchanged, so
' nothing here checks that Min is below Max or that a unit suits its range.
Option Strict On
Public Class ARRAY_EXTRA_PARAMETERS_CLASS
#Region "Fields"
    ''' <summary>
    ''' Starts False and changes only through the Friend setter.
    ''' </summary>
    Private bExists As Boolean = False
    ''' <summary>
    ''' Units start as empty strings rather than Nothing.
    ''' </summary>
    Private sAxis1Unit As String = ""
    ''' <summary>
    ''' Both limits of each axis start at 0, so an axis that is never set reads as the range 0 to 0.
    ''' </summary>
    Private dAxis1Min As Double = 0
    Private dAxis1Max As Double = 0
    Private sAxis2Unit As String = ""
    Private dAxis2Min As Double = 0
    Private dAxis2Max As Double = 0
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
    Public Property Axis1Unit() As String
        Get
            Return Me.sAxis1Unit
        End Get
        Friend Set(ByVal sAxis1Unit As String)
            Me.sAxis1Unit = sAxis1Unit
        End Set
    End Property
    Public Property Axis1Min() As Double
        Get
            Return Me.dAxis1Min
        End Get
        Friend Set(ByVal dAxis1Min As Double)
            Me.dAxis1Min = dAxis1Min
        End Set
    End Property
    Public Property Axis1Max() As Double
        Get
            Return Me.dAxis1Max
        End Get
        Friend Set(ByVal dAxis1Max As Double)
            Me.dAxis1Max = dAxis1Max
        End Set
    End Property
    Public Property Axis2Unit() As String
        Get
            Return Me.sAxis2Unit
        End Get
        Friend Set(ByVal sAxis2Unit As String)
            Me.sAxis2Unit = sAxis2Unit
        End Set
    End Property
    Public Property Axis2Min() As Double
        Get
            Return Me.dAxis2Min
        End Get
        Friend Set(ByVal dAxis2Min As Double)
            Me.dAxis2Min = dAxis2Min
        End Set
    End Property
    Public Property Axis2Max() As Double
        Get
            Return Me.dAxis2Max
        End Get
        Friend Set(ByVal dAxis2Max As Double)
            Me.dAxis2Max = dAxis2Max
        End Set
    End Property
#End Region ' Properties
End Class
