' Validates the settings-file and output-name text boxes of the export form and decides whether
' the Export and Save buttons are enabled. Each TextChanged handler runs its validator. The
' validator stores a pass/fail result in a form field, colors the box white or red, and then calls
' UpdateExportState. UpdateExportState combines both results with OverallValid, NoErrors and the
' active device's unsaved-change state. For the format that allows an absent settings file,
' validation also loads the file into a memory segment manager.
Imports System.IO
Imports IxdeLio

Namespace Asap2ExportForms
Partial Friend Class ExportForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ASAP2_Main_Layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents COMMAND_Export As System.Windows.Forms.Button
    Friend WithEvents optionsGB As System.Windows.Forms.GroupBox
    Friend WithEvents A2_optionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CHECK_A2_LogFile As System.Windows.Forms.CheckBox
    Friend WithEvents outpufileGB As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BrowseOutput As System.Windows.Forms.Button
    Friend WithEvents LABEL_OUTPPUTNAME As System.Windows.Forms.TextBox
    Friend WithEvents validationGB As System.Windows.Forms.GroupBox
    Friend WithEvents SETTINGSFILEGB As System.Windows.Forms.GroupBox
    Friend WithEvents LABEL_SETTINGSFILE_NAME As System.Windows.Forms.TextBox
    Friend WithEvents namesFormatGB As System.Windows.Forms.GroupBox
    Friend WithEvents TABS_namesformat As System.Windows.Forms.TabControl
    Friend WithEvents NF_Page2 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page3 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page4 As System.Windows.Forms.TabPage
    Friend WithEvents NF_Page5 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CHECK_ChannelsValidation As System.Windows.Forms.Label
    Friend WithEvents channelvalimage As System.Windows.Forms.PictureBox
    Friend WithEvents CHECK_CalibrationsValidation As System.Windows.Forms.Label
    Friend WithEvents calibvalimage As System.Windows.Forms.PictureBox
    Friend WithEvents NF_Page1 As System.Windows.Forms.TabPage
    Friend WithEvents COMMAND_save As System.Windows.Forms.Button
    Friend WithEvents DescriptorGroups As System.Windows.Forms.GroupBox
    Friend WithEvents Lingue As Asap2ExportModels.NoWheelComboBox
    Friend WithEvents Descrittori As Asap2ExportModels.NoWheelComboBox
    Friend WithEvents CHECK_TEXTRECORDS As System.Windows.Forms.Label
    Friend WithEvents textrecords As System.Windows.Forms.PictureBox
    Friend WithEvents NF_Page6 As System.Windows.Forms.TabPage
    Friend WithEvents BrowseSettingsFile As System.Windows.Forms.Button
    Friend WithEvents ClearINI As System.Windows.Forms.Button
    Friend WithEvents UpdateTimer As Timer
    Friend WithEvents html_optionsLayout As TableLayoutPanel
    Friend WithEvents CHECK_HTML_OPEN_ONLY As CheckBox
    Friend WithEvents replaceDisplayIdentifierWithAsap3Name As CheckBox
    Friend WithEvents replaceNameWithAsap3Name As CheckBox
    Friend WithEvents CHECK_NEW_DLL As CheckBox
    Friend WithEvents replaceRelatedChannelWithLabelIfMissing As CheckBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents RefreshTimer As Timer

    Public Event StateChanged As CloseCallback

#Region "SHARED CONTROLS EVENT TRACE"

    ''' <summary>
    ''' Export stays disabled while the active device has unsaved changes, whether flagged by
    ''' LogicallyDeclaredChangeFlag or pending in the DataSet. Save is enabled exactly in that case,
    ''' so the two buttons are never enabled at the same time.
    ''' </summary>
    Public Sub UpdateExportState()

        Dim bChanges = DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag _
                       Or DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges()

        ' _loadingSettings holds the settings-file result from ValidateSettingsFile and
        ' _suppressEvents holds the output-name result from ValidateOutputName, and both must be
        ' True for Export to be enabled.
        COMMAND_Export.Enabled = _loadingSettings AndAlso _suppressEvents _
                                 AndAlso OverallValid AndAlso NoErrors AndAlso Not bChanges

        COMMAND_save.Enabled = bChanges

    End Sub

    Private Sub OnSettingsFileNameChanged(sender As Object, e As EventArgs) Handles LABEL_SETTINGSFILE_NAME.TextChanged
        'check if LABEL_SETTINGSFILE_NAME exists
        ValidateSettingsFile()
    End Sub

    Public Sub ValidateSettingsFile()
        ' For any other SelectedFormat neither case matches, so _loadingSettings keeps its
        ' previous value and only the box color and button states are refreshed.
        Select Case SelectedFormat
            Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.SETTINGS_MAY_VOID

                ' A blank or whitespace-only name is accepted, meaning no settings file is used;
                ' for example "   " trims to "" and gives True even though File.Exists is False.
                _loadingSettings = (File.Exists(LABEL_SETTINGSFILE_NAME.Text) Or LABEL_SETTINGSFILE_NAME.Text.Trim = "")

                ' Runs whether or not the check passed, because LoadSettingsFile does nothing when
                ' the file is missing.
                LoadSettingsFile()

            Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.SETTING_MUST_EXIST
                _loadingSettings = (File.Exists(LABEL_SETTINGSFILE_NAME.Text))

        End Select


        If _loadingSettings Then
            LABEL_SETTINGSFILE_NAME.BackColor = Color.White
        Else
            LABEL_SETTINGSFILE_NAME.BackColor = Color.Red
        End If

        UpdateExportState()
    End Sub

    Private Sub LoadSettingsFile()
        Dim nomefile = LABEL_SETTINGSFILE_NAME.Text

        ' A blank or missing path leaves any manager built earlier in _memorySegments in place
        ' rather than clearing it.
        If File.Exists(nomefile) Then

            _memorySegments = New Asap2MemorySegmentManager(nomefile)

        End If
    End Sub

    Private Sub OnOutputNameChanged(sender As Object, e As EventArgs) Handles LABEL_OUTPPUTNAME.TextChanged
        ValidateOutputName()
    End Sub

    Public Sub ValidateOutputName()
        ' The text is not trimmed, so a name made only of spaces passes, and only a completely
        ' empty box turns red and blocks export.
        _suppressEvents = Not (LABEL_OUTPPUTNAME.Text = "")
        If _suppressEvents Then
            LABEL_OUTPPUTNAME.BackColor = Color.White
        Else
            LABEL_OUTPPUTNAME.BackColor = Color.Red
        End If
        ' Runs on every keystroke through the TextChanged handler, so the Export button follows
        ' the box contents immediately.
        UpdateExportState()
    End Sub

#End Region

End Class
End Namespace
