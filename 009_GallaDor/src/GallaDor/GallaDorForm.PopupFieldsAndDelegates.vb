' Declares part of a UserControl: the context-menu item and separator fields, a set of delegate
' types, and a small structure describing a table. Because the menu fields are declared
' WithEvents, any method elsewhere in the class with a matching Handles clause attaches to
' whichever item is currently assigned. Each delegate fixes the exact parameter list that a
' handler for its event must accept.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Windows.Forms
Imports System.Resources


Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Fields stay Nothing until assigned; assigning a new item moves any Handles-based handlers
    ''' from the old item to the new one.
    ''' </summary>
    Public WithEvents ELVENOXdbPOPRemoveRecord As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPRenameField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPRemoveField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPResizeTextField As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ELVENOXdbPOPSortBySelectedAreaColumns As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separators only split the popup menu into visual groups and raise no click logic of their
    ''' own.
    ''' </summary>
    Public WithEvents ELVENOXdbPOPCloneTableSize_Separator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ELVENOXdbPOPRemoveRecord_Separator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ELVENOXdbPOPSelectedArea_Separator As System.Windows.Forms.ToolStripSeparator

    Public Delegate Sub AddMRU_EventEventHandler(file As String)
    ''' <summary>
    ''' This signature and the next are identical: the usual sender and EventArgs pair plus an
    ''' Integer index, so one handler method can match both.
    ''' </summary>
    Public Delegate Sub ClonePOP_eventEventHandler(sender As Object, e As System.EventArgs, index As Integer)
    Public Delegate Sub CloneSelectedAreaPOP_eventEventHandler(sender As Object, e As System.EventArgs, index As Integer)
    Public Delegate Sub DatabaseClosedEventHandler()
    Public Delegate Sub EvidenziaDifferenzeTabella_eventEventHandler(indicetabella As Integer, GraficaForzata As Boolean, index As Integer)
    Public Delegate Sub FieldAddedEventHandler()
    Public Delegate Sub FieldRemovedEventHandler()
    Public Delegate Sub FieldRenamedEventHandler()
    Public Delegate Sub Generale_ClickkaEventHandler()
    Public Delegate Sub ListaTabelle_ClickkaEventHandler()
    Public Delegate Sub ListaTabelle_MouseClickkaEventHandler(e As System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' GridScrollEventArgs comes from the SuperGrid namespace imported above, not from Windows
    ''' Forms.
    ''' </summary>
    Public Delegate Sub ListaTabelle_ScrollaEventHandler(sender As Object, e As GridScrollEventArgs)
    Public Delegate Sub MainSplit_SplitterMoved_exportEventHandler(sender As Object, e As System.Windows.Forms.SplitterEventArgs)
    Public Delegate Sub MostraTabelleDiverseInLista_eventEventHandler()
    Public Delegate Sub OperazioniDiCaricamento_eventEventHandler()
    Public Delegate Sub RecordAddedEventHandler()
    Public Delegate Sub RecordRemovedEventHandler()
    Public Delegate Sub RemoveMRU_EventEventHandler(file As String)
    Public Delegate Sub SettaColoriIndexAttivo_EventEventHandler()
    ''' <summary>
    ''' The index is a Short, unlike the Integer indexes elsewhere; converting an Integer such as
    ''' 40000 to this parameter throws OverflowException.
    ''' </summary>
    Public Delegate Sub SettaIndexAttivo_EventEventHandler(index As Short)
    ''' <summary>
    ''' These three delegates all take DataGridViewCellMouseEventArgs, which carries the row and
    ''' column indexes of the clicked cell.
    ''' </summary>
    Public Delegate Sub Tabella_CellMouseClickkaEventHandler(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Public Delegate Sub Tabella_ColumnHeaderMouseClickkaEventHandler(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Public Delegate Sub Tabella_RowHeaderMouseClickkaEventHandler(e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    Public Delegate Sub TableAddedEventHandler()

    ''' <summary>
    ''' As a value type, each copy holds its own four fields, and a new instance starts with every
    ''' Boolean False and RowCount 0.
    ''' </summary>
    Public Structure TableAttributes
        Public Exists As Boolean
        Public RowCount As Integer
        Public Schema As Boolean
        Public Content As Boolean
    End Structure

    ''' <summary>
    ''' Both indexes are passed ByVal, so a handler changing them has no effect on the caller.
    ''' </summary>
    Public Delegate Sub TableCellChangedEventHandler(Rec As Integer, Fil As Integer)
    Public Delegate Sub TableLoadedEventHandler()
    Public Delegate Sub TableRemovedEventHandler()
    Public Delegate Sub TableRenamedEventHandler()
    Public Delegate Sub TableRowValidatedEventHandler()
    Public Delegate Sub TableScrollEventHandler()
    Public Delegate Sub TableSelectionChangedEventHandler()
    Public Delegate Sub TableSortedEventHandler()
    Public Delegate Sub TextFieldResizedEventHandler()
End Class
End Namespace
