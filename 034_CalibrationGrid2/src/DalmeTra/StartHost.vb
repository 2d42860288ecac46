' Scales the form's designer size by the application's X and Y factors, loads the form's language
' texts, passes the current selection to Start1, and closes on Escape or when Start1 raises
' CalibrationIsLoaded.
Namespace DalmeTra
Public Class StartHost

    Public Sub New()
        'Aggiunto per aggiustamento dimensionamento maschera Form 1024x768
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim size1 As Drawing.Size = Me.Size
        ' Each axis is scaled separately, so 800x600 with ScaleX and ScaleY of 1.28 becomes
        ' 1024x768.
        Dim width1 As Double = size1.Width * App.State.ApplicationState.ScaleX
        Dim height1 As Double = size1.Height * App.State.ApplicationState.ScaleY
        Me.Size = New System.Drawing.Size(CInt(width1), CInt(height1))
        'Fine Modifica
    End Sub

    Private Sub StartHost_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub StartHost_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        IxneLor.FormAndControlModule.Carico_lingua_form(App.Data.StartupModule.SettingsDataSet, App.State.ApplicationState.LanguageCode, Me, Me.Name, False)
        ' Options are set before Start1 is enabled.
        Start1.SetOptions(App.Data.StartupModule.CurrentSelection)
        Start1.Enabled = True
    End Sub

    Private Sub Start1_CalibrationIsLoaded() Handles Start1.CalibrationIsLoaded
        Me.Close()
    End Sub

    Private Sub Start1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Start1.Load

    End Sub
End Class
End Namespace
