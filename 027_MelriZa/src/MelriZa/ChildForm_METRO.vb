' Hosts one ScreenContent for the window index given to the constructor; it fills the MetroForm
' and has its vertical scroll bar hidden. Key presses are forwarded to the display form at that
' index, and closing the window runs the calibration loader's startup checks.
Imports DevComponents.DotNetBar.Metro

Namespace MelriZa
Public Class ChildForm_METRO
    Inherits MetroForm

    Public MainContainer As ScreenContent
    Private myWindowIndex As Int16


    Public Sub New(ByVal in_windowindex As Int16)
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        myWindowIndex = in_windowindex
        ' KeyPreview lets the form's KeyDown handler see keys before the focused control inside
        ' ScreenContent, so they can be forwarded.
        Me.KeyPreview = True
        MainContainer = New ScreenContent(myWindowIndex)

        MainContainer.VScrollBarO.Visible = False
        MainContainer.Dock = DockStyle.Fill
        Me.Controls.Add(MainContainer)

    End Sub

    Public Function GetwindowIndex() As Int16
        Return myWindowIndex
    End Function

    Private Sub ChildForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ControlConfiguration.CalibrationWindowLoader.RunStartupChecks()
    End Sub

    Private Sub ChildForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        AppState.DisplayState.DisplayForms(myWindowIndex).HandleKeyDown(sender, e)
    End Sub

    Private Sub ChildForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
