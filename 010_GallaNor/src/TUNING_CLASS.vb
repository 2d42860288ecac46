' Holds tuning settings: an Exists flag, a correction type, a default value and a flag exposed as
' WriteIfDisabledFlag, each readable by any caller and set through a Friend setter.
Option Strict On
Public Class TUNING_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Defaults to DISABLED, so CorrectionType reports that value until a setter call changes it.
    ''' </summary>
    Private eCorrectionType As CORRECTION_TYPE_ENUM = CORRECTION_TYPE_ENUM.DISABLED
    ''' <summary>
    ''' Starts at 0 and is stored without any range check.
    ''' </summary>
    Private dDefaultValue As Double = 0
    ''' <summary>
    ''' Stores the value of WriteIfDisabledFlag and starts False.
    ''' </summary>
    Private bReadOnly As Boolean = False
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
    Public Property DefaultValue() As Double
        Get
            Return Me.dDefaultValue
        End Get
        Friend Set(ByVal dDefaultValue As Double)
            Me.dDefaultValue = dDefaultValue
        End Set
    End Property
    Public Property CorrectionType() As CORRECTION_TYPE_ENUM
        Get
            ' Reads the same field that the setter writes through Me.
            Return eCorrectionType
        End Get
        Friend Set(ByVal eCorrectionType As CORRECTION_TYPE_ENUM)
            Me.eCorrectionType = eCorrectionType
        End Set
    End Property
    Public Property WriteIfDisabledFlag() As Boolean
        Get
            Return Me.bReadOnly
        End Get
        Friend Set(ByVal bReadOnly As Boolean)
            Me.bReadOnly = bReadOnly
        End Set
    End Property
#End Region ' Properties
End Class
