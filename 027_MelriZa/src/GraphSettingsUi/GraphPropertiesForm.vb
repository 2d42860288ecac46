' Lets the operator edit the chart's colours and the highlighted-line thickness, then either saves
' them or discards them. On load the form assigns the live settings in
' ChartColorSettings.GRAPH_DATA_STRUCT to EDIT_Graph_STRUCT. Every colour button, and the
' thickness box, then changes only EDIT_Graph_STRUCT and the matching preview label. Confirming
' assigns EDIT_Graph_STRUCT back to GRAPH_DATA_STRUCT, writes its seven values to the device
' settings store and raises a change notification. Cancel, Escape and the timer all close the form
' through CloseForm, which neither saves nor notifies.
Option Strict Off
Option Explicit On

Imports App.Devices
Imports AppState
Imports ChartColorSource
Imports StreamCopy
Imports CalibrationNotifications

Namespace GraphSettingsUi
''' <summary>
''' All edits stay in EDIT_Graph_STRUCT until _Command1_0 is clicked, so closing by any other route
''' leaves the persisted settings untouched.
''' </summary>
Friend Class GraphPropertiesForm
    Inherits System.Windows.Forms.Form

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Escape takes the same path as the cancel button. The form's KeyDown only sees keys typed
    ''' into child controls when KeyPreview is enabled.
    ''' </summary>
    Private Sub FrmGraphProp_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                CloseForm()
        End Select
    End Sub

    Private Sub FrmGraphProp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The language call runs before anything else in Load, and the preview labels are filled
        ' only after it.
        IxneLor.FormAndControlModule.Carico_lingua_form(MdiController.LanguageDataSet, DisplayState.TitleText, Me, Me.Name, False)

        ' From here on, the colour handlers, the thickness box and the save routine all read and
        ' write EDIT_Graph_STRUCT, not GRAPH_DATA_STRUCT.
        ChartColorSettings.EDIT_Graph_STRUCT = ChartColorSettings.GRAPH_DATA_STRUCT

        ' Each preview label shows its colour by converting the stored integer colour back to a
        ' .NET Color.
        Label_background_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.BackColor)
        Label_Grid_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.GridColor)
        Label_NormalLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.LinesColor)
        Label_HighlightedLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.HLineColor)
        Label_Cursor_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CursorColor)
        label_CurrentValue_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CurrentValueColor)
        ' Str puts a leading space in front of positive numbers and always uses a dot, so Trim is
        ' needed. For example, 2.5 becomes " 2.5" and then "2.5", which Val reads back as 2.5.
        spessore.Text = Trim(Str(ChartColorSettings.EDIT_Graph_STRUCT.HLineThickness))
        ' Setting the height of the second row to zero hides that row of the command grid.
        GrigliaComandi.RowStyles(1).Height = 0

    End Sub
    Private Sub spessore_TextChanged(sender As Object, e As System.EventArgs) Handles spessore.TextChanged

        ' Only values above 0.5 and below 10 are kept. Val reads the leading number: "3abc" stores
        ' 3, while "12", "0" or an empty box reverts at once. Because of this the operator cannot
        ' clear the box; they have to type over the digit.
        If Val(spessore.Text) > 0.5 And Val(spessore.Text) < 10 Then
            ' Val is evaluated separately for the check and for the store. And evaluates both
            ' comparisons.
            ChartColorSettings.EDIT_Graph_STRUCT.HLineThickness = Val(spessore.Text)
        Else
            ' Assigning Text from inside its own TextChanged handler raises the event again. When
            ' the stored value is in range, that second pass passes the check and stores the same
            ' value.
            spessore.Text = Trim(Str(ChartColorSettings.EDIT_Graph_STRUCT.HLineThickness))
            Exit Sub
        End If


    End Sub
    Private Sub spessore_Enter(sender As Object, e As System.EventArgs) Handles spessore.Enter

    End Sub
    ''' <summary>
    ''' When focus leaves the box, the text is rewritten from the stored value, so "3abc" is shown
    ''' as "3".
    ''' </summary>
    Private Sub spessore_Leave(sender As Object, e As System.EventArgs) Handles spessore.Leave
        spessore.Text = Trim(Str(ChartColorSettings.EDIT_Graph_STRUCT.HLineThickness))
    End Sub
    ''' <summary>
    ''' This is the shared exit for cancel, Escape and the timer. It skips the save routine, so
    ''' nothing reaches DeviceXmlStore and WindowMessageNotifier is not called.
    ''' </summary>
    Public Sub CloseForm()
        'ANNULLA
        Me.Close()
    End Sub
    ''' <summary>
    ''' GRAPH_DATA_STRUCT is assigned before anything is written or announced. As a result, the live
    ''' settings already hold the new values when the notification goes out. Each setting is stored
    ''' under the "EditorGraph" section with its own key, and the value is converted with CStr.
    ''' </summary>
    Private Sub CMD0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Command1_0.Click

        'CONFERMA
        ChartColorSettings.GRAPH_DATA_STRUCT = ChartColorSettings.EDIT_Graph_STRUCT

        'Back Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                         MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "BackColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.BackColor), False, False)


        'Grid Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                         MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "GridColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.GridColor), False, False)

        'Lines Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                          MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "LinesColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.LinesColor), False, False)

        'HLine Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                        MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "HLineColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.HLineColor), False, False)

        'Cursor Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                        MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "CursorColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.CursorColor), False, False)

        'Current Value Color
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                        MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "CurrentValueColor", CStr(ChartColorSettings.EDIT_Graph_STRUCT.CurrentValueColor), False, False)

        'HLine Thickness
        MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, _
                                           MdiController.CurrentAlterDeviceMode, _
                                         AppUtilities.LastStatusText, _
                                         "EditorGraph", _
                                         "HLineThickness", CStr(ChartColorSettings.EDIT_Graph_STRUCT.HLineThickness), False, False)

        ' This is raised once, after all seven settings have been written, and the form then
        ' closes directly rather than through CloseForm.
        WindowMessageNotifier.NotifyGraphicParametersChanged()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The cancel button discards EDIT_Graph_STRUCT by closing without assigning it to
    ''' GRAPH_DATA_STRUCT.
    ''' </summary>
    Private Sub CMD1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _Command1_1.Click
        CloseForm()
    End Sub

    ''' <summary>
    ''' The dialog is preloaded with the current background colour. ShowDialog's result is not
    ''' checked, so the colour the dialog holds afterwards is used whether or not it was confirmed.
    ''' That colour is then converted to an integer, and it is accepted only if the integer is not
    ''' negative.
    ''' </summary>
    Private Sub CMD2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_background_color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.BackColor)
        ' The previous Azzera_Dialogs value is saved and then restored once the dialog closes. The
        ' flag is True only while the dialog is open, and afterwards it keeps whatever value it
        ' had before.
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        ' Passing My.Forms.frmMDI as the owner makes that form, not this one, the parent of the
        ' modal dialog.
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        ' A negative conversion result leaves both the stored colour and the preview label
        ' unchanged.
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.BackColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            Label_background_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.BackColor)
        End If

    End Sub

    ''' <summary>
    ''' This uses the same pattern as the background button, applied to GridColor and its preview
    ''' label.
    ''' </summary>
    Private Sub CMD3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Grid_color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.GridColor)
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.GridColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            Label_Grid_color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.GridColor)
        End If

    End Sub

    ''' <summary>
    ''' The normal-line colour is kept in the LinesColor field, which is saved under the
    ''' "LinesColor" key.
    ''' </summary>
    Private Sub CMD4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_NormalLine_Color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.LinesColor)
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.LinesColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            Label_NormalLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.LinesColor)
        End If

    End Sub

    ''' <summary>
    ''' The highlighted-line colour goes into HLineColor. Its thickness is edited separately in the
    ''' spessore box.
    ''' </summary>
    Private Sub CMD5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_HighlightedLine_Color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.HLineColor)
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.HLineColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            Label_HighlightedLine_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.HLineColor)
        End If

    End Sub

    ''' <summary>
    ''' This uses the same dialog, flag and non-negative guard sequence, applied to CursorColor.
    ''' </summary>
    Private Sub CMD6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_Cursor_Color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CursorColor)
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.CursorColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            Label_Cursor_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CursorColor)
        End If

    End Sub

    ''' <summary>
    ''' This is the last colour button; it updates CurrentValueColor and label_CurrentValue_Color.
    ''' </summary>
    Private Sub CMD7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command_CurrentValue_Color.Click

        _colorDialog.Color = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CurrentValueColor)
        Dim Temp_Old_Azzera_Dialogs As Boolean = MdiController.Azzera_Dialogs
        MdiController.Azzera_Dialogs = True
        _colorDialog.ShowDialog(My.Forms.frmMDI)
        MdiController.Azzera_Dialogs = Temp_Old_Azzera_Dialogs
        Dim intcol As Integer = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
        If intcol >= 0 Then
            ChartColorSettings.EDIT_Graph_STRUCT.CurrentValueColor = IxneLor.FormAndControlModule.GetIntColorFromNET(_colorDialog.Color)
            label_CurrentValue_Color.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(ChartColorSettings.EDIT_Graph_STRUCT.CurrentValueColor)
        End If

    End Sub

    ''' <summary>
    ''' On each tick, the timer closes the form without saving if either DisplayState flag is set.
    ''' Or evaluates both flags every time.
    ''' </summary>
    Private Sub Timer1_Timer(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

        If DisplayState.PWRESETDetected = True Or DisplayState.IsRightToLeft = True Then
            CloseForm()
        End If

    End Sub
End Class
End Namespace
