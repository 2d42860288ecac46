' Lets the user choose how the calibration editor shows its columns: whether ID, description or
' both appear, fill or best-fit sizing, and whether the tree grows and shrinks. Load reads the
' three stored values from the Editor section for this station and sets the controls to match. OK
' writes them back as number strings and then refreshes the editor of every calibration that is
' loaded. Cancel, the timer and Escape close the dialog without saving, and the GrowAndShrinkTree
' box is enabled only while best-fit sizing is chosen.
Imports VallaLin
Imports ECTDbClassLibrary
Imports TalvaLor
Imports LandaVik
Imports IxneLor
Imports System.Windows.Forms
Imports App.Data
Imports App.State
Imports CalibrationMessaging
Imports CalibrationGrid2
Imports DeviceHelpers

Namespace DalmeTra
Public Class FrmCustomizeView

    ''' <summary>
    ''' Each ColumnsVisibility check is its own If, so the checked option writes its code: 0 for ID
    ''' and description, 1 for ID only, 2 for description only. Load reads back these same codes.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If DisplayID_And_Description_Option.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsVisibility", "0", , False)
        End If
        If DisplayID_Option.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsVisibility", "1", , False)
        End If
        If Description_Option.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsVisibility", "2", , False)
        End If

        If ColumnSizeFillMode_Option.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsResizeMode", "0", , False)
        End If
        If ColumnSizeBestFitMode_Option.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsResizeMode", "1", , False)
        End If
        ' GrowAndShrinkTree is always written, as 1 or 0, even when the box is disabled because
        ' fill sizing is chosen.
        If GrowAndShrinkTree.Checked = True Then
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "GrowAndShrinkTree", "1", , False)
        Else
            StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "GrowAndShrinkTree", "0", , False)
        End If

        ' The loop runs after all three values are saved and walks every calibration slot. Only
        ' slots with CalibrazioneCaricata set get their editor settings reloaded and their columns
        ' redefined, recursively from the first root node. The Count check avoids indexing
        ' Nodes(0) on an empty tree.
        For i_Dev = 0 To UBound(ApplicationState.Calibrations)
            If ApplicationState.Calibrations(i_Dev).CalibrazioneCaricata = True Then
                CalibrationGridModule.LoadEditorSettings(i_Dev)
                If ApplicationState.CalibrationEditors(i_Dev).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                    ApplicationState.CalibrationEditors(i_Dev).RidefinisciParametriColonneDEV_tuttiiNodi_ricorsivo(ApplicationState.CalibrationEditors(i_Dev).ElencoGruppiEOggettiTreeDEV.Nodes(0))
                End If
            End If
        Next
        ' Setting DialogResult before closing lets a caller using ShowDialog tell OK apart from
        ' Cancel.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Annulla()
    End Sub
    ''' <summary>
    ''' This is public so other code can cancel the dialog. The timer also uses it.
    ''' </summary>
    Public Sub Annulla()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Because Load sets KeyPreview, the form sees keys before its controls do, so Escape closes
    ''' the dialog from any control without saving.
    ''' </summary>
    Private Sub frmCustomizeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        Dim Shift As Integer = (e.KeyData \ &H10000)
        Select Case KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub FrmCustomizeView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, Me, Me.Name, False)
        Me.KeyPreview = True

        ' The stored string goes through Val, then CInt. Any number other than 0, 1 or 2, such as
        ' 7, falls to Case Else and selects ID and description.
        Select Case CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsVisibility")))
            Case 0
                Me.DisplayID_And_Description_Option.Checked = True
            Case 1
                Me.DisplayID_Option.Checked = True
            Case 2
                Me.Description_Option.Checked = True
            Case Else
                Me.DisplayID_And_Description_Option.Checked = True
        End Select

        ' Fill sizing disables GrowAndShrinkTree and best fit enables it. An unknown value such as
        ' 3 is treated as fill sizing.
        Select Case CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "ColumnsResizeMode")))
            Case 0
                Me.ColumnSizeFillMode_Option.Checked = True
                GrowAndShrinkTree.Enabled = False
            Case 1
                Me.ColumnSizeBestFitMode_Option.Checked = True
                GrowAndShrinkTree.Enabled = True
            Case Else
                Me.ColumnSizeFillMode_Option.Checked = True
                GrowAndShrinkTree.Enabled = False
        End Select
        'GrowAndShrinkTree
        Dim ValoreSalvato As Integer = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.StationName, "Editor", "GrowAndShrinkTree"))
        ' Only a stored 1 checks the box; any other number leaves it unchecked.
        If ValoreSalvato = 1 Then
            GrowAndShrinkTree.Checked = True
        Else
            GrowAndShrinkTree.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' On each tick, if CalibrationBridge.CalibrationFlagFour is True, the dialog is cancelled and
    ''' closed without saving.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If CalibrationBridge.CalibrationFlagFour = True Then
            Annulla()
        End If

    End Sub
    Private Sub ColumnSizeFillMode_Option_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnSizeFillMode_Option.CheckedChanged
    End Sub
    ''' <summary>
    ''' Keeps GrowAndShrinkTree enabled exactly while best fit is checked, the same rule Load
    ''' applies when it reads the stored sizing mode.
    ''' </summary>
    Private Sub ColumnSizeBestFitMode_Option_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnSizeBestFitMode_Option.CheckedChanged
        GrowAndShrinkTree.Enabled = ColumnSizeBestFitMode_Option.Checked
    End Sub
End Class
End Namespace
