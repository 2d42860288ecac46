' Holds the designer-managed half of a Windows Forms user control: a component container, the
' visual and non-visual parts reached through WithEvents fields, a few private state fields and
' flags, a set of public numeric constants, and the Dispose override. Because the control fields
' are declared WithEvents, Handles clauses elsewhere in the class can bind to their events.
' Dispose tears down the container first and then always hands off to the base control.
Namespace ZenteVex
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class frmTrasTable
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Container for non-visual components; it may stay Nothing, which is why Dispose checks it
        ''' before use.
        ''' </summary>
        Dim _components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Because these fields are WithEvents, assigning a new instance to one moves every
        ''' Handles-clause handler to the new object and detaches it from the old one.
        ''' </summary>
        Friend WithEvents _myTimer As System.Windows.Forms.Timer
        Friend WithEvents _deviceList As AdvancedDataGridView.TreeGridView
        Friend WithEvents _pathGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _pathLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _binariesTablesSplitContainer As System.Windows.Forms.SplitContainer
        Friend WithEvents _firmwareGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _binariesContainer As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _binariesCommandsPanel As System.Windows.Forms.Panel
        Friend WithEvents _sendBothButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _saveBinButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _binariesGrid As System.Windows.Forms.DataGridView
        Friend WithEvents _tablesContainer As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _tablesCommandsPanel As System.Windows.Forms.Panel
        Friend WithEvents _saveGeneralCalibrationNkButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _sendGeneralCalibrationButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _tablesDestinationsSplitContainer As System.Windows.Forms.SplitContainer
        Friend WithEvents _generalCalibrationGrid As System.Windows.Forms.DataGridView
        Friend WithEvents _generalTargetGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _generalTargetList As System.Windows.Forms.CheckedListBox
        Friend WithEvents _statusStrip As System.Windows.Forms.StatusStrip
        Friend WithEvents _statusLabel As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents _saveSRecordBButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _saveGeneralSRecordButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _addressComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _setupCalibrationGrid As System.Windows.Forms.DataGridView
        Friend WithEvents _setupCalibrationContainer As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _saveSetupSRecordButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _saveSetupNkButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _sendSetupCalibrationButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _setupTabPanel As System.Windows.Forms.Panel
        Friend WithEvents _encryptionKeyTimer As System.Windows.Forms.Timer
        Friend WithEvents _binariesCommandsLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _tablesCommandsLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _setupCommandsLayout As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _sendFirmwareButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _sendBinaryButton As DevComponents.DotNetBar.ButtonX
        Friend WithEvents _toolTip As System.Windows.Forms.ToolTip
        Friend WithEvents _gridColumn As DevComponents.DotNetBar.SuperGrid.GridColumn

        ''' <summary>
        ''' Dim at class level makes these fields Private, so this state can be read and changed
        ''' only by code in this class, including its other partial parts.
        ''' </summary>
        Dim WorkingFolder As String
        Public Event CloseMe As CloseMeEventHandler
        Dim _currentDeviceId As String
        Dim _isLoadingSelection As Boolean
        Dim _isCalibrating As Boolean
        Dim _deviceHasNoChildren As Boolean
        Dim _isBinaryDevice As Boolean
        Dim _encryptionKey As String
        Dim _firmwarePath As String
        Dim _binaryPath As String

        Public Const PROGRAMMER_ID_ECT = 1
        Public Const PROGRAMMER_ID_LCT = 2
        Public Const PROGRAMMER_ID_TCT = 3
        Public Const PROGRAMMER_ID_ZCT = 4
        Public Const PROGRAMMER_ID_WEBCONT = 5
        Public Const PROGRAMMER_ID_EFINET = 20

        Dim _hasChanges As Boolean

        ''' <summary>
        ''' The attribute makes the debugger step over this method by default.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Try/Finally makes sure the base Dispose still runs if disposing the container
            ' throws, so the control's own handle and its child controls are still released.
            Try
                ' When disposing is False the call comes from finalization, where other managed
                ' objects may already be finalized, so only the base cleanup runs.
                If disposing AndAlso _components IsNot Nothing Then
                    _components.Dispose()
                End If
            Finally
                ' Passes the same flag on, so the base class frees its own resources under the
                ' same rule for explicit disposal versus finalization.
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class
End Namespace
