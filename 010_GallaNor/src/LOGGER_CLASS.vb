' Keeps logger settings: an Exists flag, an Enabled flag, a byte count per single value and a
' period, each with a public getter and a Friend setter.
Option Strict On
Public Class LOGGER_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Enabled and Exists are separate fields, so setting one leaves the other unchanged.
    ''' </summary>
    Private bEnabled As Boolean = False
    ''' <summary>
    ''' Both integers start at 0 and are stored unchecked, so zero or negative counts and periods
    ''' reach readers exactly as set.
    ''' </summary>
    Private iLoggerNbyteSingleValue As Integer = 0
    Private iLoggerPeriod As Integer = 0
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
    Public Property Enabled() As Boolean
        Get
            Return Me.bEnabled
        End Get
        Friend Set(ByVal bEnabled As Boolean)
            Me.bEnabled = bEnabled
        End Set
    End Property
    Public Property LoggerNByteSingleValue() As Integer
        Get
            Return Me.iLoggerNbyteSingleValue
        End Get
        Friend Set(ByVal iLoggerNbyteSingleValue As Integer)
            Me.iLoggerNbyteSingleValue = iLoggerNbyteSingleValue
        End Set
    End Property
    Public Property LoggerPeriod() As Integer
        Get
            Return Me.iLoggerPeriod
        End Get
        Friend Set(ByVal iLoggerPeriod As Integer)
            Me.iLoggerPeriod = iLoggerPeriod
        End Set
    End Property
#End Region ' Properties
End Class
