' Declares what a gauge control offers its callers: position, size, value text, orientation and
' whether the user may change it, plus methods to set its scale from a control definition, move
' its pointer and pass it a key.
Namespace ControlTypes
''' <summary>
''' A circular or linear gauge control: its scale, pointers and value text.
''' </summary>
Public Interface IGaugeControl
    ReadOnly Property CtrlWinKey As String
    Property Divider As Integer
    Property MyGauge_Left As Single
    Property MyGauge_Top As Single
    Property MyGauge_Size As Size
    Property MyGauge_ValueText As String
    Property AllowUserChange As Boolean
    Property GaugeOrientation As Orientation
    Sub Let_Gauge_MinMaxValuesRangesUnitTicks(ByVal in_contro As VallaLin.CtrlWinClass, ByVal minvalue As Double, ByVal maxvalue As Double, ByVal divider As Integer, ByVal DampeningSweepTime As Double, ByVal minor As Double, ByVal major As Double)
    Sub Processkey(ByVal keyvalue As Integer)
    Sub Let_Gauge_Pointer_Value(ByVal value As Double)
End Interface
End Namespace
