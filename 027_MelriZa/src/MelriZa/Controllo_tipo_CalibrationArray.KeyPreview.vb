' Implements a Windows Forms user control that edits a calibration array through a grid and a
' Nevron 3D chart. The constructor records the size ratio and window index, builds the designer
' layout, and resets the editing state. It then prepares this window's form state, the toolbar
' highlight and the dynamic edit point setting, and finally sets up the chart. Keyboard messages
' are taken in ProcessKeyPreview before the focused child handles them. Key-down moves the grid
' selection through GridArrow and then passes the key on to Form_Editor_KeyDown with a shift flag.
Imports GallaNor.CommonModuleAC
Imports GallaNor
Imports System.Math
Imports System.Threading.Thread
Imports DevComponents.DotNetBar
Imports GallaNor.BRISATIXDeviceDataColector
Imports System.Runtime.InteropServices
Imports IxneLor



Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl

    Dim _refreshTimer As New Timer
    Dim _gridVisible As Boolean = False
    ''' <summary>
    ''' Holds 31 values, indices 0 through 30.
    ''' </summary>
    Dim CalibrationLimits(0 To 30) As Double ' copia dei dati della pagina
    Dim _lineColorActive As Color = Color.FromArgb(0, 0, 255) 'blu
    Dim _highValueColor As Color = Color.FromArgb(255, 0, 0) 'red
    Dim FirstOffset As Integer = 0
    Dim EndIndex As Integer = 1 'assembly iniziale
    Dim ArrayState As New EvneZa.SituazioneArrayCalibrazioneType

#Region "Context menu items"
    Public Valore_input_diretto_separatore As New ToolStripSeparator
    Public Valore_input_diretto As New ToolStripTextBox
    Public correzione_assoluta_valore_separatore As New ToolStripSeparator
    Public correzione_assoluta_valore As New ToolStripTextBox
    Public correzione_assoluta_valore_etichetta As New ToolStripLabel("+-")
    Public correzione_percentuale_valore_separatore As New ToolStripSeparator
    Public correzione_percentuale_valore As New ToolStripTextBox
    Public correzione_percentuale_valore_etichetta As New ToolStripLabel("%")
    Public correzione_1step_metodo_separatore As New ToolStripSeparator
    Public correzione_1step_metodo_combo As New ToolStripComboBox
    Public BP3D_Label As New Label
    Public BP3D_TEXT As New ToolStripTextBox
#End Region

    Dim _isInitialized As Boolean = False
    Dim _sizeRatio As Single = 1.0F
    Dim _lastMinimum As Single = -1.0F
    Dim _lastMaximum As Single = -1.0F
    Dim _lastStep As Single = -1.0F
    Dim _lastOffset As Single = -1.0F

    Public Sub InizializzazioniGeneraliDelChart3d()

        Chart3d.Settings.ShapeRenderingMode = Nevron.GraphicsCore.ShapeRenderingMode.None

        ' The panel selector tool is added before the trackball tool, so the trackball acts on the
        ' panel that the selector picks.
        With Chart3d.Controller
            .Tools.Add(New Nevron.Chart.Windows.NPanelSelectorTool)
            .Tools.Add(New Nevron.Chart.Windows.NTrackballTool)
        End With

        ' This assumes Charts holds at least one chart. It hides the back and left walls of the
        ' first chart only.
        Chart3d.Charts(0).Wall(Nevron.Chart.ChartWallType.Back).Visible = False
        Chart3d.Charts(0).Wall(Nevron.Chart.ChartWallType.Left).Visible = False

    End Sub

    Sub New(ByVal in_windowindex As Integer, ByVal IN_SizeRatio As Single)

        'gestione scalatura fine pagine
        _sizeRatio = IN_SizeRatio

        ' An auto-sized, top-centred label is stored as _statusLabel before InitializeComponent
        ' runs.
        Dim l_Label As New Label
        l_Label.AutoSize = True
        l_Label.TextAlign = ContentAlignment.TopCenter
        _statusLabel = l_Label

        'Impostazione dell'indice della finestra
        ArrayIndex = in_windowindex

        'la windows form designer richiede questa chiamata.
        InitializeComponent()

        ' These are reset after InitializeComponent, so the control starts uninitialized,
        ' unmodified and not editable, with no current cell.
        _isInitialized = False
        _currentCell = Nothing
        DataModified = False
        _allowEditing = False

        animation_is_available = True
        ' ArrayIndex must already be a valid index into FormStates, which is why it is assigned
        ' above.
        AppState.DisplayState.FormStates(ArrayIndex).Base.TabelType = 1

        'localizzazioni dinamiche
        ApplyLocalization()

        ' Collapsing Panel2 on both splitters leaves only each one's first panel visible.
        SplitGridE3d.Panel2Collapsed = True
        SplitGridE2D.Panel2Collapsed = True

        ' Only non-virtual states get a new reference channel, built over the first server node's
        ' comm object. Virtual states keep whatever they already hold.
        If Not AppState.DisplayState.FormStates(ArrayIndex).VirtualBP Then
            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph = New BRISATIXBaseClassLibrary.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
            AppState.DisplayState.FormStates(ArrayIndex).ReferenceChannelGraph.InitAsChannel("", Nothing, "", False, AppState.DisplayState.LanguageIndex, False, "")
        End If

        ' BUTTON11 to BUTTON14 lose their highlight and BUTTON10 gains it, so BUTTON10 shows as
        ' the active one.
        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON11"))

        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON12"))

        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON13"))

        ToolStripHighlighting.ToolStripHighlighter.RemoveHighlight(ToolStripVettore.Items("BUTTON14"))

        ToolStripHighlighting.ToolStripHighlighter.ApplyHighlight(ToolStripVettore.Items("BUTTON10"))


        ' The stored value is compared as text. "1" or "-1" gives TickCount 1 and "0" gives 0. Any
        ' other value also gives 0, and "0" is written back so the next load finds a valid entry.
        Select Case App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Editor_Dynamic_Edit_Point", "Enabled", False)
            Case "1", "-1"
                AppState.DisplayState.TickCount = 1
            Case "0"
                AppState.DisplayState.TickCount = 0
            Case Else
                AppState.DisplayState.TickCount = 0
                App.Devices.MdiController.DeviceXmlStore.Salva_Settaggi(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
        End Select

        'settaggio del working point in base ai settaggi 
        SettaWorkingPointAlCaricamento()

        ' Event handling is switched on and the control is hidden before the chart is prepared,
        ' which is the last step.
        EventsHandling = True
        Me.Visible = False

        InizializzazioniGeneraliDelChart3d()

    End Sub


#Region "Procedure di gestione della finestra grafica"

    ''' <summary>
    ''' Returning True stops the focused child, such as the grid, from handling the message itself.
    ''' This means the grid's own arrow navigation is replaced by GridArrow.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        Dim key_up_down As Boolean = False

        Select Case m.Msg
            ' WParam carries the virtual key code. The KeyEventArgs holds only that code, without
            ' modifiers, so Shift is passed separately as 0 or 1. For example, Enter leaves
            ' GridArrow doing nothing and reaches Form_Editor_KeyDown as Keys.Return with 0.
            Case &H100 'WM_KEYDOWN Then Key is down
                Dim e As New KeyEventArgs(CType(m.WParam.ToInt32, Keys))
                GridArrow(CType(m.WParam.ToInt32, Keys))          'frecce
                Dim shift_key_down As Integer = 0          'tasti freccia
                If My.Computer.Keyboard.ShiftKeyDown Then
                    shift_key_down = 1
                End If
                Form_Editor_KeyDown(e, e.KeyCode, shift_key_down)    'comandi Enter/Esc
                key_up_down = True
            ' Key-up is consumed with no further action, so children never see key releases
            ' either.
            Case &H101 'WM_KEYUP 
                Dim e As New KeyEventArgs(CType(m.WParam.ToInt32, Keys))
                key_up_down = True
        End Select
        ' Any other message, for example WM_CHAR, goes to the base implementation.
        If Not key_up_down Then
            Return MyBase.ProcessKeyPreview(m)
        End If
        Return key_up_down
    End Function


    ''' <summary>
    ''' protocollo intermediario per i tasti non certificati
    ''' </summary>
    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        ' Masking with KeyCode drops the modifier bits, so Shift+Left or Ctrl+Down is also treated
        ' as an input key instead of moving focus.
        Select Case (keyData And Keys.KeyCode)
            Case Keys.Right, Keys.Left, Keys.Up, Keys.Down               'controllo su cursore per non saltare almeno seequenza logica
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>
    ''' Moves the current cell one step in the arrow's direction, with no wrap-around. Each move is
    ''' bounds-checked first, and any exception is only printed.
    ''' </summary>
    Public Sub GridArrow(e As Keys)
        ' With no current cell, no arrow key has any effect.
        If Grid_New.CurrentCell Is Nothing Then
            Return
        End If

        Select Case e

            ' At column 0, Left leaves the selection where it is.
            Case Keys.Left                      'solo se non sono gia a zero possono retrocedere di uno a sx
                If Grid_New.CurrentCell.ColumnIndex > 0 Then
                    Try
                        Grid_New.CurrentCell = Grid_New.Rows(Grid_New.CurrentCell.RowIndex).Cells(Grid_New.CurrentCell.ColumnIndex - 1)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If

            Case Keys.Right                     'nel caso sono ad un punto in cui posso avanzare
                ' With 5 columns, Right moves column 3 to column 4. At column 4 the selection
                ' stays put.
                If Grid_New.CurrentCell.ColumnIndex < Grid_New.Columns.Count - 1 Then
                    Try
                        Grid_New.CurrentCell = Grid_New.Rows(Grid_New.CurrentCell.RowIndex).Cells(Grid_New.CurrentCell.ColumnIndex + 1)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Case Keys.Up
                ' At row 0, Up leaves the selection where it is.
                If Grid_New.CurrentCell.RowIndex > 0 Then       'solo se non sono gia a zero possono retrocedere di uno in su
                    Try
                        Grid_New.CurrentCell = Grid_New.Rows(Grid_New.CurrentCell.RowIndex - 1).Cells(Grid_New.CurrentCell.ColumnIndex)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            Case Keys.Down                     'nel caso sono ad un punto in cui posso avanzare
                ' At the last row, index Rows.Count - 1, Down leaves the selection unchanged.
                If Grid_New.CurrentCell.RowIndex < Grid_New.Rows.Count - 1 Then
                    Try
                        Grid_New.CurrentCell = Grid_New.Rows(Grid_New.CurrentCell.RowIndex + 1).Cells(Grid_New.CurrentCell.ColumnIndex)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If


        End Select

    End Sub

#End Region

End Class


End Namespace
