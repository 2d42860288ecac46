' A TextBox that reports its position and size in unscaled units through IDisplayControl,
' multiplying by SizeRatio when set and dividing by it when read. Each setter keeps the exact
' scaled value in a matching m_LastOrg field and applies the rounded value to the control. Each
' getter passes both values to SelectSecond before scaling back. Stored values use the ratio in
' effect when they were set, so SizeRatio should be set before the Control properties.
Namespace MelriZa
Public Class Controllo_tipo_TextBox
    Inherits TextBox
    'Per componente display permettere sizeratio

    Implements IDisplayControl

    Private m_SizeRatio As Single = 1
    ''' <summary>
    ''' Each is -1 until its setter runs, then holds the scaled value before rounding.
    ''' </summary>
    Private m_LastOrgLeft As Single = -1
    Private m_LastOrgTop As Single = -1
    Private m_LastOrgWidth As Single = -1
    Private m_LastOrgHeight As Single = -1

    Public Sub New(ByVal IN_SizeRatio As Single)

        MyBase.New()

        m_SizeRatio = IN_SizeRatio

    End Sub
    Public Property SizeRatio() As Single Implements IDisplayControl.SizeRatio
        Get
            Return m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            ' Changing the ratio neither moves the control nor rescales the stored values.
            m_SizeRatio = Value
        End Set
    End Property

    Public Property ControlLeft() As Single Implements IDisplayControl.ControlLeft
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_LastOrgLeft, Left) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_LastOrgLeft = Value * m_SizeRatio
            ' For example, Value 10.4 with ratio 1.5 stores 15.6 and sets Left to 16; Left is
            ' assigned only when this rounded value differs.
            If Left <> CInt(Value * m_SizeRatio) Then Left = CInt(Value * m_SizeRatio)
        End Set
    End Property

    Public Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_LastOrgTop, Top) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_LastOrgTop = Value * m_SizeRatio
            If Top <> CInt(Value * m_SizeRatio) Then Top = CInt(Value * m_SizeRatio)
        End Set
    End Property

    Public Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_LastOrgWidth, Width) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_LastOrgWidth = Value * m_SizeRatio
            If Width <> CInt(Value * m_SizeRatio) Then Width = CInt(Value * m_SizeRatio)
        End Set
    End Property

    Public Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_LastOrgHeight, Height) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_LastOrgHeight = Value * m_SizeRatio
            If Height <> CInt(Value * m_SizeRatio) Then Height = CInt(Value * m_SizeRatio)
        End Set
    End Property

End Class
End Namespace
