' Plays the same role as ChildForm_METRO on a plain form. It hosts a full-size ScreenContent for
' its window index, with the vertical scroll bar hidden, and forwards KeyDown to the display form
' at that index. The calibration loader's startup checks run once the window closes.
Namespace MelriZa
Public Class ChildForm_NATIVE

    Public MainContainer As ScreenContent
    Private myWindowIndex As Int16


    Public Sub New(ByVal in_windowindex As Int16)
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        myWindowIndex = in_windowindex
        MainContainer = New ScreenContent(myWindowIndex)

        MainContainer.VScrollBarO.Visible = False
        MainContainer.Dock = DockStyle.Fill
        Me.Controls.Add(MainContainer)

    End Sub

    Public Function GetwindowIndex() As Int16
        Return myWindowIndex
    End Function

    Private Sub ChildForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ControlConfiguration.CalibrationWindowLoader.RunStartupChecks()
    End Sub

    Private Sub ChildForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        AppState.DisplayState.DisplayForms(myWindowIndex).HandleKeyDown(sender, e)
    End Sub

End Class
End Namespace
