' Holds the settings for one array: its kind, the active Bp calculation mode, and a reference
' measurement and label for the value and for each of two axes, plus an increment id. Every
' property can be read by any caller but set only through a Friend setter, so only code in the
' same assembly can fill it in. Each setter stores its argument unchanged, and no setter reads or
' updates another field, so the properties can be assigned in any order.
Option Strict On

Public Class ARRAY_CLASS
#Region "Fields"
    ''' <summary>
    ''' Starts False and changes only when code in the assembly assigns Exists.
    ''' </summary>
    Private bExists As Boolean = False
    ''' <summary>
    ''' The two enum fields start at STANDARD_ARRAY and LINEAR, so a new instance reports those
    ''' values rather than an unset state.
    ''' </summary>
    Private eArraytype As ARRAY_TYPE_ENUM = ARRAY_TYPE_ENUM.STANDARD_ARRAY
    Private eActiveBpCalculationMode As ARRAY_AXIS_BP_CALCULATION_MODE_ENUM = ARRAY_AXIS_BP_CALCULATION_MODE_ENUM.LINEAR
    ''' <summary>
    ''' All text fields start as empty strings rather than Nothing, so a property that is never
    ''' assigned still returns a usable String.
    ''' </summary>
    Private sValueReferenceMeasurement As String = ""
    Private sAxis1ReferenceMeasurement As String = ""
    Private sAxis2ReferenceMeasurement As String = ""
    ''' <summary>
    ''' The label fields keep Measurement in their names, but they are exposed as ValueLabel,
    ''' Axis1Label and Axis2Label.
    ''' </summary>
    Private sValueLabelMeasurement As String = ""
    Private sAxis1LabelMeasurement As String = ""
    Private sAxis2LabelMeasurement As String = ""
    Private sIncrementId As String = ""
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
    Public Property ArrayType() As ARRAY_TYPE_ENUM
        Get
            Return Me.eArraytype
        End Get
        Friend Set(ByVal eArraytype As ARRAY_TYPE_ENUM)
            Me.eArraytype = eArraytype
        End Set
    End Property
    Public Property ValueReferenceMeasurement() As String
        Get
            Return Me.sValueReferenceMeasurement
        End Get
        Friend Set(ByVal sValueReferenceMeasurement As String)
            Me.sValueReferenceMeasurement = sValueReferenceMeasurement
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes sValueLabelMeasurement, so a rename must change the field and both
    ''' accessors together.
    ''' </summary>
    Public Property ValueLabel() As String
        Get
            Return Me.sValueLabelMeasurement
        End Get
        Friend Set(ByVal sValueLabel As String)
            Me.sValueLabelMeasurement = sValueLabel
        End Set
    End Property
    Public Property Axis1Label() As String
        Get
            Return Me.sAxis1LabelMeasurement
        End Get
        Friend Set(ByVal sAxis1LabelMeasurement As String)
            Me.sAxis1LabelMeasurement = sAxis1LabelMeasurement
        End Set
    End Property
    Public Property Axis2Label() As String
        Get
            Return Me.sAxis2LabelMeasurement
        End Get
        Friend Set(ByVal sAxis2LabelMeasurement As String)
            Me.sAxis2LabelMeasurement = sAxis2LabelMeasurement
        End Set
    End Property
    ' sIncrementId
    Public Property IncrementID() As String
        Get
            Return Me.sIncrementId
        End Get
        Friend Set(ByVal sIncrementId As String)
            Me.sIncrementId = sIncrementId
        End Set
    End Property ' sIncrementId

    Public Property Axis1ReferenceMeasurement() As String
        Get
            Return Me.sAxis1ReferenceMeasurement
        End Get
        Friend Set(ByVal sAxis1ReferenceMeasurement As String)
            Me.sAxis1ReferenceMeasurement = sAxis1ReferenceMeasurement
        End Set
    End Property
    Public Property Axis2ReferenceMeasurement() As String
        Get
            Return Me.sAxis2ReferenceMeasurement
        End Get
        Friend Set(ByVal sAxis2ReferenceMeasurement As String)
            Me.sAxis2ReferenceMeasurement = sAxis2ReferenceMeasurement
        End Set
    End Property

    ''' <summary>
    ''' The enum is passed through unchecked, so an integer cast to
    ''' ARRAY_AXIS_BP_CALCULATION_MODE_ENUM is stored as given even if it matches no named member.
    ''' </summary>
    Public Property ArrayAxisActiveBpCalculationMode() As ARRAY_AXIS_BP_CALCULATION_MODE_ENUM
        Get
            Return Me.eActiveBpCalculationMode
        End Get
        Friend Set(ByVal eActiveBpCalculationMode As ARRAY_AXIS_BP_CALCULATION_MODE_ENUM)
            Me.eActiveBpCalculationMode = eActiveBpCalculationMode
        End Set
    End Property
#End Region ' Properties
End Class
