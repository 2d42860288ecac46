' Gathers user32 and gdi32 imports with module-level settings that other code reads and writes as
' shared state, and removes the sunken edge from the MDI client area. RemoveMdiClientBorder finds
' the MDI client among the MDI form's controls, changes its extended style through the imports
' declared here, then has Windows redraw the frame so the change shows.
Imports System.Runtime.InteropServices

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
    Private Declare Function GetWindowLongA Lib "user32" Alias "GetWindowLongA" (ByVal p0 As IntPtr, ByVal p1 As Integer) As Integer
    Private Declare Function SetWindowLongA Lib "user32" Alias "SetWindowLongA" (ByVal p0 As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer) As Integer

    ''' <summary>
    ''' Declared with DllImport rather than Declare so the call uses StdCall and the Auto charset;
    ''' RemoveMdiClientBorder relies on it to apply a style change.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SetWindowPos", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Function SetWindowPos(ByVal p0 As IntPtr, ByVal p1 As IntPtr, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer, ByVal p6 As Integer) As Boolean
    End Function
    Public Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Integer
    Public Declare Function LockWindowUpdate Lib "user32" Alias "LockWindowUpdate" (ByVal p0 As Integer) As Integer
    Public Declare Function GetParent Lib "user32" Alias "GetParent" (ByVal p0 As IntPtr) As Integer
    Public Declare Function IsWindowVisible Lib "user32" Alias "IsWindowVisible" (ByVal p0 As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal p0 As Integer, ByVal p1 As Integer) As Integer

#Region "Other Declarations"

    Public Declare Function StretchBlt Lib "gdi32" Alias "StretchBlt" (ByVal p0 As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As IntPtr, ByVal p6 As Integer, ByVal p7 As Integer, ByVal p8 As Integer, ByVal p9 As Integer, ByVal p10 As Integer) As Integer

    Public ExtendedGaugeEnabled As Boolean = True


    ' Grid Options
    Public GridSpacing As Integer
    Public FrameDelay As Integer
    Public MinWidth As Integer
    Public PaddingOuter As Integer = 50
    Public PaddingMiddle As Integer = 30
    Public PaddingInner As Integer = 20
    Public IsVisible As Boolean

    Public IsLocked As Boolean
    Public CurrentWindowIndex As Integer = -1
    Public MatchingKeys As New List(Of String)

    Public ActiveContainer As Windows.Forms.Control
    Public Title As String
    Public Label As String
    Public Flags As Byte
    Public LearnStatusText As String
    Public LearnStatusDetail As String
    Public EngineDbPath As String
    Public Description As String
    Public Opacity As Byte
    Public Key As String

    Public IsDirty As Boolean
    Public Level As Byte
    Public IsActive As Boolean

    Public ScaleFactor As Single
    Public Mode As AppState.DisplayState.Padding2
    Public PendingWindowIndex As Integer

    Public IsBusy As Boolean

    Public DebugLevel As Integer
    Public Height As Integer
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so callers can read its Length before any
    ''' arguments are assigned.
    ''' </summary>
    Public Arguments() As String = {}


#End Region

#Region "Public Sub/Function"

    Public Sub RemoveMdiClientBorder()

        Dim MDIClientHandle As MdiClient = Nothing
        ' Stops at the first MdiClient found; if the form has none, the variable stays Nothing and
        ' nothing is changed.
        For Each subcontrol As Control In App.Devices.MdiController.MdiForm.Controls

            MDIClientHandle = TryCast(subcontrol, MdiClient)

            If MDIClientHandle IsNot Nothing Then
                Exit For

            End If

        Next

        If MDIClientHandle IsNot Nothing Then
            ' Index -20 is GWL_EXSTYLE, so this reads the extended window style bits.
            Dim result As Integer = GetWindowLongA(MDIClientHandle.Handle, -20)
            ' &H200 is WS_EX_CLIENTEDGE; Xor flips that bit, clearing it when it is set, e.g.
            ' &H200 becomes 0.
            result = result Xor &H200
            SetWindowLongA(MDIClientHandle.Handle, -20, result)
            ' Flags 39 are SWP_NOSIZE, SWP_NOMOVE, SWP_NOZORDER and SWP_FRAMECHANGED (1+2+4+32),
            ' so size, position and Z order stay while the frame is recalculated; without this the
            ' old edge stays drawn.
            SetWindowPos(MDIClientHandle.Handle, IntPtr.Zero, 0, 0, 0, 0, 39)


        End If

    End Sub




#End Region


End Module

End Namespace
