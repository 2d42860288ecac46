' A picture box whose position and size are read and written through IDisplayControl in units
' scaled by SizeRatio. Each setter multiplies the value by the ratio, keeps the product in a field
' and moves or resizes the box to it. Each getter passes that field and the box's current pixel
' value to CalibrationWindowLoader.SelectSecond and divides the result by the ratio.
Imports LandaVik

Namespace MelriZa
Public Class Controllo_Command
    Inherits PictureBox
    Implements IDisplayControl

    Sub New(ByVal IN_SizeRatio As Single)
        MyBase.New()
        ' The getters divide by this ratio, so a ratio of zero gives infinite or NaN Single
        ' results rather than an exception.
        m_SizeRatio = IN_SizeRatio
    End Sub

    Private m_SizeRatio As Single = 1.0
    ''' <summary>
    ''' Changing the ratio later rescales neither the stored fields nor the box's current bounds.
    ''' </summary>
    Property SizeRatio() As Single Implements IDisplayControl.SizeRatio
        Get
            Return m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_SizeRatio = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the scaled left edge, which stays -1.0 until the setter first runs.
    ''' </summary>
    Private m_ControlLeft As Single = -1.0
    Property ControlLeft() As Single Implements IDisplayControl.ControlLeft
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlLeft, Me.Left)) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            ' With a ratio of 1.5, a value of 10 stores 15 and moves Left to 15.
            m_ControlLeft = Value * m_SizeRatio
            ' Comparing against the CInt-rounded product leaves Left untouched when it already
            ' equals that pixel value.
            If Not Me.Left = CInt(Value * m_SizeRatio) Then
                Me.Left = Value * m_SizeRatio
            End If
        End Set
    End Property

    Private m_ControlTop As Single = -1.0
    Property ControlTop() As Single Implements IDisplayControl.ControlTop
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlTop, Me.Top)) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlTop = Value * m_SizeRatio
            If Not Me.Top = CInt(Value * m_SizeRatio) Then
                Me.Top = Value * m_SizeRatio
            End If
        End Set
    End Property

    Private m_ControlWidth As Single = -1.0
    Property ControlWidth() As Single Implements IDisplayControl.ControlWidth
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlWidth, Me.Width)) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlWidth = Value * m_SizeRatio
            If Not Me.Width = CInt(Value * m_SizeRatio) Then
                Me.Width = Value * m_SizeRatio
            End If
        End Set
    End Property

    Private m_ControlHeight As Single = -1.0
    Property ControlHeight() As Single Implements IDisplayControl.ControlHeight
        Get
            ' As in the other getters, a ratio of 2 turns a selected 40 pixels into a height of
            ' 20.
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(m_ControlHeight, Me.Height)) / m_SizeRatio
        End Get
        Set(ByVal Value As Single)
            m_ControlHeight = Value * m_SizeRatio
            If Not Me.Height = CInt(Value * m_SizeRatio) Then
                Me.Height = Value * m_SizeRatio
            End If
        End Set
    End Property


End Class
End Namespace
