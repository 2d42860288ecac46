Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    Friend WithEvents ContenitoreCanali_EX As TableLayoutPanel
    Friend WithEvents PanelBarra As Panel
    Friend WithEvents ChannelsNavigator As BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As ToolStripSeparator
    Friend WithEvents ChannelsNavigator_AddNewItem As ToolStripButton
    Friend WithEvents ChannelsNavigator_CompleteWithDevice As ToolStripButton
    Friend WithEvents ChannelsNavigator_DeleteItem As ToolStripButton
    Friend WithEvents ChannelsNavigator_Inherits As ToolStripButton
    Friend WithEvents ChannelsNavigator_GestioneVariabiliELF As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents cerca As ToolStripLabel
    Friend WithEvents RICERCATO_Channel As ToolStripTextBox
    Friend WithEvents ContextMenuStrip_Channel As ContextMenuStrip
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ChannelsMainSplitContainer As SplitContainer
    Friend WithEvents ChannelsNavigator_TSSizeChecker As ToolStripButton
    Friend WithEvents ContenitoreCanali_split As SplitContainer
    Friend WithEvents tuttiGB As GroupBox
    Friend WithEvents GroupBoxGruppi As GroupBox
    Friend WithEvents Channels_Values_GroupsLayout As TableLayoutPanel
    Friend WithEvents Panel110 As Panel
    Friend WithEvents Label38 As Label
    Friend WithEvents Panel111 As Panel
    Friend WithEvents CHANNELS_AggiungiLinkAGruppo As Button
    Friend WithEvents CHANNELS_eliminaLinkAGruppo As Button
    Friend WithEvents Panel112 As Panel
    Friend WithEvents CHANNELS_AvailableGroups As DataGridView
    Friend WithEvents Panel113 As Panel
    Friend WithEvents CHANNELS_Groups As DataGridView
    Friend WithEvents Panel114 As Panel
    Friend WithEvents Label39 As Label
    Friend WithEvents Panel115 As Panel
    Friend WithEvents Label40 As Label
    Friend WithEvents Filterlabel As ToolStripLabel
    Friend WithEvents Filtrato As ToolStripTextBox
    Friend WithEvents ChannelsNavigator_Links As ToolStripButton
    Friend WithEvents ExplorerLayout As TableLayoutPanel
    Friend WithEvents ChannelsBar As ValnoTix.PropertyControl
    Friend WithEvents CHANNELS_ALL As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents ChannelsNavigator_ImportFromA2l As ToolStripButton

End Class
End Namespace
