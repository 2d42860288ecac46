Imports GallaNor

Namespace GallaDor
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    Private _currentColumnResizeMode As Integer


    ''' <summary>
    ''' Public Const values are copied into every assembly that reads them at compile time, so
    ''' changing one means rebuilding those assemblies too. The sedicino, diciottino and ventolino
    ''' fields below are separate from these constants and start at 0, not at these values.
    ''' </summary>
    Public Const sedicino_base As Integer = 16
    Public Const diciottino_base As Integer = 18
    Public Const ventolino_base As Integer = 20
    Public sedicino As Integer
    Public diciottino As Integer
    Public ventolino As Integer

    ''' <summary>
    ''' Because of WithEvents, any Handles clause on MruList follows the field: assigning a new
    ''' instance moves those handlers to it, and assigning Nothing unhooks them.
    ''' </summary>
    Private WithEvents MruList As MRU

    ' PER PUNTARE IN UN GENERICO INDICE
    Public IndiceRecordCorrenteBase0 As Integer
    Public IndiceFieldCorrenteBase0 As Integer
    ''' <summary>
    ''' Both start at 0, which is also the first row and the first column.
    ''' </summary>
    Public SelectedColumn As Integer
    Public SelectedRow As Integer

    Private _lastCellValue As String

    Public AperturaDatabase_in_corso As Boolean

    ' PER GESTIRE LO EVENTO CELL_ENTER CHE VIENE CHIAMATO (TRAMITE IL RIGHTCLICK) PRIMA DI
    ' TOP_LEFT_CELL_CHANGED CHE SERVE A LEGGERE LA SELEZIONE CORRENTE (LATA SELEZIONE NELLA TABELLA
    ' VIENE ROVINATA DAL CELL_ENET)
    Public TableScroll_InCorso As Boolean
    Public ModificaSelezioneInCorso As Boolean


    ' NECESSARI PER GESTIRE IL SALVATAGGIO NEGLI UNDO/REDO
    Private _savedDisplayOrder As String
    ''' <summary>
    ''' These start at 0, which is also a valid index, so a value of 0 cannot tell a pending
    ''' undo/redo entry from one that was never set.
    ''' </summary>
    Private _savedCurrentRow As Integer
    Private _savedCurrentColumn As Integer
    Private _savedFirstRow As Integer
    Private _savedFirstColumn As Integer

#Region "DBFUNCTIONS"
    '***************************************************************************************************************************************
    '***************************************************************************************************************************************
    '***************************************************************************************************************************************
    '******* VARIABILI ELVENO *****************************************************************************************************************
    '***************************************************************************************************************************************
    '***************************************************************************************************************************************
    '***************************************************************************************************************************************
    Private _remoteDeviceManagement As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Private _remotable32Agent As Remotable32AgentInterface.IRemotable32AgentInterface

    ''' <summary>
    ''' As a Short, this index is limited to -32768 through 32767.
    ''' </summary>
    Public MyIndex As Short

    ' PER SISTEMARE IL BUG DI WIN2 (PER FUNZIONARE CORRETTAMENTE ED EVITARE PROBLEMI CON LO SFONDO SBIANCATO
    ' DEL DATAFRAME DEVO CHE L'ELVENOLibrary NON AGISCE SU ALCUNO DATAFRAME, CHIUNQUE SIA)
    Public SonoSolo As Boolean
#End Region

#Region "delcum"
#Region "variabili"

    ''' <summary>  DATABASE CORRENTEMENTE APERTO</summary>
    Private _textDatabase As LorneDor.EFITBaseNET

#End Region


#End Region

#Region "proprietà"
#Region "Flag_di_stato"
    Private _hasDifferences As Boolean
#End Region
#End Region


#Region "METODI"

#Region "variabili"
    ''' <summary> ATTIVO INDICA SE IL CONTROLLO è ATTIVO E QUINDI
    ''' VA CONSIDERATO O INNESCATO OPPURE NO</summary>
    Public Attivo As Boolean
    Public UserModifyingRowFlag As Boolean

#End Region

#End Region

#Region "INDICI_DELLE_LIBRERIE"
    Private _defaultCellBackColorValue As Integer
    Private _redColorValue As Integer
    Private _moccasinColorValue As Integer
    Private _goldColorValue As Integer
    Private _grayColorValue As Integer
#End Region

#Region "Colori"
    ''' <summary>
    ''' Color is a structure, so these fields hold Color.Empty until assigned, never Nothing.
    ''' </summary>
    Private DefaultCellBackColor As Color
    Private RedColor As Color
    Private MoccasinColor As Color
    Private GoldColor As Color
    Private GrayColor As Color
    Public FirstCompare As Boolean

#End Region

    Public IndiceRigaSelezionataNellaGridDelleTabelle As Integer
    Public NomeTabellaSelezionata As String

#Region "Eventi da intercettare"
#Region "Attributi"


#Region "SettaIndexAttivo_Event"
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so raising these events needs no null
    ''' check.
    ''' </summary>
    Public Event SettaIndexAttivo_Event As SettaIndexAttivo_EventEventHandler
#End Region

#Region "SettaColoriIndexAttivo_Event"
    Public Event SettaColoriIndexAttivo_Event As SettaColoriIndexAttivo_EventEventHandler
#End Region

#Region "Generale_Clickka"
    Public Event Generale_Clickka As Generale_ClickkaEventHandler
#End Region

#Region "ListaTabelle_Clickka"
    Public Event ListaTabelle_Clickka As ListaTabelle_ClickkaEventHandler
#End Region

#End Region

#End Region


#Region "Variabili per lo sfondo"
    ''' <summary>
    ''' This is Nothing until it is dimensioned with two bounds.
    ''' </summary>
    Public ColoriLoc(,) As Integer

#End Region


#Region "INSERITO IN EFITBASENET"

    Public MyDataSet As System.Data.DataSet

    Public DatabaseFileName As String
    Public OtherChanges As Boolean


    ''' <summary>
    ''' This is Nothing until it is allocated. Each entry is a Short, so values are limited to
    ''' -32768 through 32767.
    ''' </summary>
    Public DiffBuffer(,) As Short
    ''' <summary>
    ''' Both start at 0, which is a valid row index, until they are assigned.
    ''' </summary>
    Public previousErrorRowIndex As Integer
    Public nextErrorRowIndex As Integer

#End Region

#Region "Windows Form Designer generated code "



#Region "popmenus"

#End Region


    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer


#End Region

End Class
End Namespace
