Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents SCALINGTYPE_1 As System.Windows.Forms.RadioButton
    Friend WithEvents _scalingType2Radio As System.Windows.Forms.RadioButton
    Friend WithEvents _scalingFormulaGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _scalingG2Label As System.Windows.Forms.Label
    Friend WithEvents _scalingO2Label As System.Windows.Forms.Label
    Friend WithEvents _scalingG1Label As System.Windows.Forms.Label
    Friend WithEvents _scalingO1Label As System.Windows.Forms.Label
    Friend WithEvents _scalingLimitsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingLimitsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _espLabel As System.Windows.Forms.Label
    Friend WithEvents Panel50 As System.Windows.Forms.Panel
    Friend WithEvents _esbpRangeLabel As System.Windows.Forms.Label
    Friend WithEvents _limitTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _limitCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel52 As System.Windows.Forms.Panel
    Friend WithEvents _limitModeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _limitModeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _limitBpRangeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _bpRangeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents _countItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _moveFirstButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _movePreviousButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _separator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _navigatorTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents _separator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents _moveLastButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _separator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _addButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _deleteButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SCALING_ID As System.Windows.Forms.Label
    Friend WithEvents _typeLabel As System.Windows.Forms.Label
    Friend WithEvents _scalingTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _referenceGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _limitBpCountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _separator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _searchLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _searchTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents _changeNameButton As System.Windows.Forms.Button
    Friend WithEvents _formulaPanel As System.Windows.Forms.Panel
    Friend WithEvents _limitsPanel As System.Windows.Forms.Panel
    Friend WithEvents _modePanel As System.Windows.Forms.Panel
    Friend WithEvents _formulaPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _buttonPanel As System.Windows.Forms.Panel
    Friend WithEvents _relatedObjectsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _deleteUnusedButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _editButton As System.Windows.Forms.Button
    Friend WithEvents ScalingsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SCALINGTYPE_1E As System.Windows.Forms.RadioButton
    Friend WithEvents _enumeratorsDataGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _contextMenu As System.Windows.Forms.ContextMenuStrip
    Private _isLoading As Boolean
End Class
End Namespace
