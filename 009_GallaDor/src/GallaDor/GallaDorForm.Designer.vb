Namespace GallaDor
Partial Class GallaDorForm
    Inherits System.Windows.Forms.UserControl


    Public Event ListaTabelle_MouseClickka As ListaTabelle_MouseClickkaEventHandler
    Public Event ListaTabelle_Scrolla As ListaTabelle_ScrollaEventHandler
    Public Event Tabella_CellMouseClickka As Tabella_CellMouseClickkaEventHandler
    Public Event Tabella_ColumnHeaderMouseClickka As Tabella_ColumnHeaderMouseClickkaEventHandler
    Public Event Tabella_RowHeaderMouseClickka As Tabella_RowHeaderMouseClickkaEventHandler

    Public Event MainSplit_SplitterMoved_export As MainSplit_SplitterMoved_exportEventHandler

    Public Event TableAdded As TableAddedEventHandler
    Public Event TableLoaded As TableLoadedEventHandler
    Public Event TableSorted As TableSortedEventHandler
    Public Event TableCellChanged As TableCellChangedEventHandler
    Public Event TableSelectionChanged As TableSelectionChangedEventHandler
    Public Event TableScroll As TableScrollEventHandler
    Public Event FieldAdded As FieldAddedEventHandler
    Public Event FieldRenamed As FieldRenamedEventHandler
    Public Event FieldRemoved As FieldRemovedEventHandler
    Public Event RecordAdded As RecordAddedEventHandler
    Public Event RecordRemoved As RecordRemovedEventHandler
    Public Event TextFieldResized As TextFieldResizedEventHandler
    Public Event TableRemoved As TableRemovedEventHandler
    Public Event TableRowValidated As TableRowValidatedEventHandler
    Public Event TableRenamed As TableRenamedEventHandler

End Class
End Namespace
