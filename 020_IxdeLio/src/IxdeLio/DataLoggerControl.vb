' Builds a two-column form of labelled text boxes, one per TabDatalogger column, and writes edits
' back into that table's first row. The constructor calls AddField for each column in turn.
' AddField adds a label and a box as one layout row, tags the box with its column name and hooks
' OnValueChanged. OnValueChanged uses that tag to find the column and skips while
' ControlRegistry.EditorFlagFillingControls is set.
Imports IxneLor.FormAndControlModule
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry

Namespace IxdeLio
''' <summary>
''' The data-logger tab: one box per field of the first row of TabDatalogger, each named
''' Value_ and the column it shows. A typed value goes back into that column, unless the editor is
''' filling the boxes (EditorFlagFillingControls).
''' </summary>
Public Class DataLoggerControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each box is assigned once, in the constructor, by AddField, and its Tag holds the column it
    ''' edits.
    ''' </summary>
    Public ReadOnly Value_AvailableBytes, Value_ChannelsCount_OffLine, Value_MaxDownloadBuffer, Value_PageAlignment As TextBox
    Public ReadOnly Value_XA_DataBeginAddress, Value_XA_DataEndAddress, Value_XA_SetupBeginAddress, Value_XA_HeaderBeginAddress As TextBox
    Public ReadOnly Value_XA_ChannelInfoBeginAddress, Value_XA_ChannelInfoSizeAddress, Value_XA_StopLoggerReqAddress As TextBox
    Public ReadOnly Value_XA_LoggerRunAddress, Value_XA_ClearLoggerDataReqAddress, Value_ClearTimeOutSec, Value_XA_SpeedChannelAddress As TextBox

    Private ReadOnly Layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}

    Public Sub New()
        Me.Name = "DataLoggerControl"
        ' Labels get a fixed 260-pixel column, and boxes take the rest of the width.
        Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 260))
        Layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        Controls.Add(Layout)
        Value_AvailableBytes = AddField("AvailableBytes")
        Value_ChannelsCount_OffLine = AddField("ChannelsCount_OffLine")
        Value_MaxDownloadBuffer = AddField("MaxDownloadBuffer")
        Value_PageAlignment = AddField("PageAlignment")
        Value_XA_DataBeginAddress = AddField("XA_DataBeginAddress")
        Value_XA_DataEndAddress = AddField("XA_DataEndAddress")
        Value_XA_SetupBeginAddress = AddField("XA_SetupBeginAddress")
        Value_XA_HeaderBeginAddress = AddField("XA_HeaderBeginAddress")
        Value_XA_ChannelInfoBeginAddress = AddField("XA_ChannelInfoBeginAddress")
        Value_XA_ChannelInfoSizeAddress = AddField("XA_ChannelInfoSizeAddress")
        Value_XA_StopLoggerReqAddress = AddField("XA_StopLoggerReqAddress")
        Value_XA_LoggerRunAddress = AddField("XA_LoggerRunAddress")
        Value_XA_ClearLoggerDataReqAddress = AddField("XA_ClearLoggerDataReqAddress")
        Value_ClearTimeOutSec = AddField("ClearTimeOutSec")
        Value_XA_SpeedChannelAddress = AddField("XA_SpeedChannelAddress")
    End Sub

    Private Function AddField(ByVal column As String) As TextBox
        ' OnValueChanged finds the column through Tag, not Name, so the Tag must match a
        ' TabDatalogger column name.
        Dim box As New TextBox With {.Name = "Value_" & column, .Tag = column, .Dock = DockStyle.Fill}
        Layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))
        ' With two columns, the label and then the box fill one row, so they must be added in this
        ' order.
        Layout.Controls.Add(New Label With {.Text = column, .Tag = "LABEL_" & column.ToUpper(), .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft})
        Layout.Controls.Add(box)
        AddHandler box.TextChanged, AddressOf OnValueChanged
        Return box
    End Function

    Private Sub DataLoggerControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
    End Sub

    Private Sub OnValueChanged(sender As Object, e As EventArgs)
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub
        Dim box As TextBox = CType(sender, TextBox)
        Dim table As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger")
        ' A missing table, an empty table or an unknown column leaves the typed text unstored.
        If table Is Nothing OrElse table.Rows.Count = 0 OrElse Not table.Columns.Contains(CStr(box.Tag)) Then Exit Sub
        ' Comparing first means that refilling a box with its stored value neither marks a change
        ' nor triggers a refresh.
        If CStr(table.Rows(0).Item(CStr(box.Tag))) <> box.Text Then
            table.Rows(0).Item(CStr(box.Tag)) = box.Text
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub
End Class
End Namespace
