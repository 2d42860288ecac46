' Declares the state of a Windows Forms user control: designer-placed components (a data grid,
' tree element styling and connectors, a tooltip, a timer), public filter objects, grid indexes, a
' two-dimensional integer buffer and Boolean flags that other parts of the class read or set. No
' logic runs here; only fields and one event are declared.
Option Explicit On
Imports DevComponents.DotNetBar
Imports System.ComponentModel
Imports DevComponents.DotNetBar.Layout
Imports DevComponents.AdvTree
Imports DevComponents.Editors
Imports GallaNor.EvneZa
Imports System.Data.OleDb
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.CoreMethods
Imports GallaNor
Imports GallaNor.CustomExceptions
Imports GallaNor.Logs
Imports DevComponents.DotNetBar.Controls
Imports System.Threading
Imports Nevron.Chart.WinForm

Namespace DalmeTra
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibC
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers with Handles clauses bind to this grid, and assigning a new grid to
    ''' the field rewires those handlers to it.
    ''' </summary>
    Friend WithEvents Fufu As System.Windows.Forms.DataGridView
    Friend WithEvents AlberoMappaElementStyle As DevComponents.Tree.ElementStyle
    Friend WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can touch these controls
    ''' directly.
    ''' </summary>
    Friend WithEvents LocalTimer As System.Windows.Forms.Timer
    Friend WithEvents NodeConnector2 As DevComponents.Tree.NodeConnector
    Friend WithEvents NodeConnector1 As DevComponents.Tree.NodeConnector

    Private _selectedNode As DevComponents.AdvTree.Node

    Public myGraphics As Graphics
    Public Grid_Filter As GridFilter
    Public BPGrid_Column0_Filter As Grid_BP_Column0_Filter
    Public BPGrid_Row0_Filter As Grid_BP_Row0_Filter


    Public eventEnabled As Boolean

    ''' <summary>
    ''' RaiseEvent on this does nothing when no handler has subscribed.
    ''' </summary>
    Public Event LoadReferenceCalibrationEvent As LoadReferenceCalibrationEventEventHandler
    Public Index_Of_3d_Edit_watermark As Integer
    Public Index_Of_3d_WorkingPoint_watermark As Integer
    Public extern_current_x_index As Integer
    Public extern_current_z_index As Integer
    Public SituazioneArrayCalibrazione As SituazioneArrayCalibrazioneType
    Public ElencoGruppiTreeToBeExpanded As Boolean
    Public beforeTV As Boolean  ' indica se far scattare o meno l'evento
    Public clickTV As Boolean  ' indica se far scattare o meno l'evento

    ''' <summary>
    ''' Dim at class level makes the field Private, and Boolean fields start as False.
    ''' </summary>
    Dim _isLoaded As Boolean

    Public manualTV As Boolean

    Public UpAndRunning As Boolean
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until an array is assigned.
    ''' </summary>
    Public MemoDatiPrimaDellaConferma(,) As Integer
    Public MemoDatiPrimaDellaConfermaValidi As Boolean
    Dim _lastInfoState As Integer
    Dim _selectedColumnIndex As Integer
    Public Bp2_Selezionato_Base1 As Integer
    Public Bp1_Selezionato_Base1 As Integer

    Dim _selectedRowIndex As Integer
    Dim _isDirty As Boolean

    Dim _currentValue As Double
    Public extern_inibisci_evento_modifica_selezione As Boolean
    Public Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso As Boolean
    Public Sto_Evidenziando_Differenze As Boolean
End Class
End Namespace
