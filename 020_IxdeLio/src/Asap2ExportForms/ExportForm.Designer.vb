Namespace Asap2ExportForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal e As Boolean)
        Try
            If e AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(e)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents ExportButton As System.Windows.Forms.Button

    Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OptionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LogFileCheck As System.Windows.Forms.CheckBox

    Friend WithEvents OutputFileGroup As System.Windows.Forms.GroupBox
    Friend WithEvents OutputFileLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BrowseOutputButton As System.Windows.Forms.Button

    Friend WithEvents OutputNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ValidationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ValidationLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SettingsFileGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IniFileLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SettingsFileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NamesFormatGroup As System.Windows.Forms.GroupBox
    Friend WithEvents NamesFormatTabs As System.Windows.Forms.TabControl
    Friend WithEvents NamesPage2 As System.Windows.Forms.TabPage
    Friend WithEvents NamesPage3 As System.Windows.Forms.TabPage
    Friend WithEvents NamesPage4 As System.Windows.Forms.TabPage
    Friend WithEvents NamesPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ContentLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents ChannelsValidationLabel As System.Windows.Forms.Label

    Friend WithEvents ChannelsValidationImage As System.Windows.Forms.PictureBox
    Friend WithEvents CalibrationsValidationLabel As System.Windows.Forms.Label

    Friend WithEvents CalibrationsValidationImage As System.Windows.Forms.PictureBox
    Friend WithEvents NamesPage1 As System.Windows.Forms.TabPage
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents LanguagesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptorGroup As System.Windows.Forms.GroupBox

    Friend WithEvents LanguagesData As Asap2ExportModels.NoWheelComboBox

    Friend WithEvents DescriptorsData As Asap2ExportModels.NoWheelComboBox
    Friend WithEvents TextRecordsLabel As System.Windows.Forms.Label

    Friend WithEvents TextRecordsImage As System.Windows.Forms.PictureBox

    Friend WithEvents NamesPage6 As System.Windows.Forms.TabPage

    Friend WithEvents BrowseSettingsButton As System.Windows.Forms.Button

    Friend WithEvents ClearIniButton As System.Windows.Forms.Button
    Friend WithEvents ExportTimer As System.Windows.Forms.Timer
    Friend WithEvents HtmlOptionsLayout As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents HtmlOpenOnlyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents IdOptionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LanguageLabel As System.Windows.Forms.Label
    Friend WithEvents ReplaceDisplayIdentifierCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReplaceNameCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NewDllCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReplaceRelatedChannelCheck As System.Windows.Forms.CheckBox

    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MainTimer As Timer

    Public Event CloseRequested As CloseCallback
    Public ResultFlag As Boolean
    Private _memorySegments As ECTDbClassLibrary.Asap2MemorySegmentManager
    Private StartTickCount As Long
    Private IsLoaded As Boolean
    Private SymbolFormatPrimary As IxdeLio.CheckNameFormat
    Private AsapKeepIds As Boolean
    Private AsapKeepNames As Boolean
    Private ReplaceRelatedChannel As Boolean
    Private HasAsapNameColumn As Boolean
    Private SelectedFormat As DeviceEditorControlRegistry.ControlRegistry.DialogKind
    Private IsInitializing As Boolean
    Private LanguageIndex As Integer
    Private StatusImages As System.Windows.Forms.ImageList
    Private _loadingSettings As Boolean
    Private _suppressEvents As Boolean
    Private OverallValid As Boolean
    Private NoErrors As Boolean
    Private ChannelNameFormat As IxdeLio.CheckNameFormat
    Private SymbolFormatSecondary As IxdeLio.CheckNameFormat
    Private CurveNameFormat As IxdeLio.CheckNameFormat
    Private MapNameFormat As IxdeLio.CheckNameFormat
    Private CuboidNameFormat As IxdeLio.CheckNameFormat
    Private AxisNameFormat As IxdeLio.CheckNameFormat
End Class
End Namespace
