Namespace IxdeLio
Partial Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    Friend WithEvents NameSearchGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutListe As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UpdateDatabase As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ArrayPortionScrollbar As System.Windows.Forms.HScrollBar
    Friend WithEvents NewName As System.Windows.Forms.TextBox
    Friend WithEvents SizeLab As System.Windows.Forms.Label
    Friend WithEvents ListsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelModifiche As System.Windows.Forms.Panel
    Friend WithEvents CurrentTableGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MainSlipContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents EliminaSelezionati As System.Windows.Forms.Button
    Friend WithEvents Aggiungi As System.Windows.Forms.Button
    Friend WithEvents EliminaErrori As System.Windows.Forms.Button
    Friend WithEvents LayOutErrori As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelErroriTot As System.Windows.Forms.Label
    Friend WithEvents BarErrori As System.Windows.Forms.HScrollBar
    Friend WithEvents LabelTitoloErrori As System.Windows.Forms.Label
    Friend WithEvents ListaLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents aggiungi_selezione_variabili_elf As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Ricercatostrip As System.Windows.Forms.ToolStrip
    Friend WithEvents RicercatoIcon As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelErroreCorrente As System.Windows.Forms.Label
    Friend WithEvents GridPanel As System.Windows.Forms.Panel
    Friend WithEvents UpdateProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents RealTimeSearch As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SearchModeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutSearchAndName As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutSearch As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutSearchMode As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SearchModeRegExp As System.Windows.Forms.RadioButton
    Friend WithEvents SearchModePrefix As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents LayoutUpdate As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutUpdateParts As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LayoutSize As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents frmELFSymbolsCheck_UseMaxSize As System.Windows.Forms.CheckBox
    Friend WithEvents Label_ByteCount As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel_label As System.Windows.Forms.Panel
    Friend WithEvents Panel_size As System.Windows.Forms.Panel
End Class
End Namespace
