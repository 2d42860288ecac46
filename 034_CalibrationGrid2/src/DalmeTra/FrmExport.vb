Imports DevComponents.DotNetBar
Imports LandaVik
Imports System.Windows.Forms
Imports BRISATIXDbClassLibrary
Imports IxneLor
Imports CalibrationGrid2
Imports App.Data
Imports App.State

Namespace DalmeTra
Public Class FrmExport

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Writes the choices back to CalibrationGridModule. A hidden or disabled box counts as not
    ''' selected even when it is checked.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        DialogResult = DialogResult.OK

        CalibrationGridModule.AllowSorting = Export_BP1.Checked And Export_BP1.Visible And Export_BP1.Enabled
        CalibrationGridModule.AllowResizing = Export_BP2.Checked And Export_BP2.Visible And Export_BP2.Enabled
        CalibrationGridModule.CanCopyBlock = Export_Values.Checked And Export_Values.Visible And Export_Values.Enabled
        If (Target_Option_Clipboard.Checked) Then
            ' ColumnCount carries the chosen target here: 1 means clipboard, 0 means calibration.
            CalibrationGridModule.ColumnCount = 1
        Else
            CalibrationGridModule.ColumnCount = 0
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub FrmExport_Load(sender As Object, e As EventArgs) Handles Me.Load

        Call Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, Me, Me.Name, False)

        Export_BP1.Text = Export_BP1.Text & "  (" & CalibrationGridModule.SelectedNodeKey & ")"
        Export_BP2.Text = Export_BP2.Text & "  (" & CalibrationGridModule.LastFilterText & ")"

        ' Each Checked assignment raises CheckedChanged, which reruns VerificaAbilitazioneElementi
        ' while the state is only partly loaded. The call at the end of Load is what settles the
        ' final enabling.
        Export_BP1.Visible = CalibrationGridModule.AutoExpand
        Export_BP1.Checked = CalibrationGridModule.AllowSorting

        Export_BP2.Visible = CalibrationGridModule.IsDirty
        Export_BP2.Checked = CalibrationGridModule.AllowResizing

        Export_Values.Visible = CalibrationGridModule.HasCustomColumns
        Export_Values.Checked = CalibrationGridModule.CanCopyBlock

        Call VerificaAbilitazioneElementi()
    End Sub


    ''' <summary>
    ''' Runs on every check change and on VisibleChanged, so it must give the same result however
    ''' often it is called.
    ''' </summary>
    Public Sub VerificaAbilitazioneElementi()
        'questa sub si ocupa di abilitare gli elementi della finestra
        'di dialogo a seconda di come risultano le condizioni geneali
        'del flusso tra loro: "target" e "attwivita`" ammesse.
        Target_Option_Calibration.Enabled = CalibrationGridModule.ExpandOnLoad
        ' Both options sit in TargetFrame, so checking clipboard unchecks calibration. That change
        ' re-enters this sub, which then takes the clipboard branch.
        If (Not Target_Option_Calibration.Enabled) Then
            Target_Option_Clipboard.Checked = True
        End If
        If (Target_Option_Calibration.Checked) Then
            'se e` selezionata l'opzione esporto per la calibrazione
            'tutto si rifa` alle tra variabili di sistema di stato:
            Export_BP1.Enabled = CalibrationGridModule.CanExportPrimaryRows
            Export_BP2.Enabled = CalibrationGridModule.CanExportPrimaryColumns
            Export_Values.Enabled = CalibrationGridModule.CanExportSecondary
        Else
            'nel caso dell'export alternativo tutto e` abilitato (ammesso esportato)
            Export_BP1.Enabled = True
            Export_BP2.Enabled = True
            Export_Values.Enabled = True
        End If

        'viene abilitato "Ok" se almeno una delle voci di seleta e` attivabile:
        'Lato precauzionale ma inutile se non cambiano le variabili di stato nella maschera
        OK_Button.Enabled = (Export_BP1.Visible And Export_BP1.Enabled And Export_BP1.Checked) Or (Export_BP2.Visible And Export_BP2.Enabled And Export_BP2.Checked) Or (Export_Values.Visible And Export_Values.Enabled And Export_Values.Checked)
    End Sub

    Private Sub Target_Option_Calibration_CheckedChanged(sender As Object, e As EventArgs) Handles Target_Option_Calibration.CheckedChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    Private Sub Target_Option_Clipboard_CheckedChanged(sender As Object, e As EventArgs) Handles Target_Option_Clipboard.CheckedChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    Private Sub Export_BP1_CheckedChanged(sender As Object, e As EventArgs) Handles Export_BP1.CheckedChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    Private Sub Export_BP2_CheckedChanged(sender As Object, e As EventArgs) Handles Export_BP2.CheckedChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    Private Sub Export_Values_CheckedChanged(sender As Object, e As EventArgs) Handles Export_Values.CheckedChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    ''' <summary>
    ''' Recomputes when the form is shown again, so a reused dialog reflects the current module
    ''' flags.
    ''' </summary>
    Private Sub FrmExport_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        Call VerificaAbilitazioneElementi()
    End Sub

    Private Sub Target_Option_Clipboard_CheckedChanged_1(sender As Object, e As EventArgs)
    End Sub

End Class
End Namespace
