Namespace MelriZa
''' <summary>
''' Place and size of a display control in its window, in the window's unscaled units (the control
''' multiplies them by SizeRatio).
''' </summary>
Public Interface IDisplayControl
    Property ControlLeft As Single
    Property ControlTop As Single
    Property ControlWidth As Single
    Property ControlHeight As Single
    Property SizeRatio As Single
End Interface
End Namespace
