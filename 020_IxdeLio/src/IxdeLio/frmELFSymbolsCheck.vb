' Declares the controls and private state of a Windows Forms form. The controls cover a type
' selector, two break-point count inputs and the labels around them, layout panels, a status strip
' and a timer. The private fields hold flags, ELF variable lists, byte buffers and error row
' indexes, and public constants hold column names.
Option Explicit On
Option Compare Binary
Option Infer Off
Imports System.Threading
Imports ECTDbClassLibrary
Imports TALDARIO
Imports ECTASAP2
Imports ECTASAP2If
Imports GallaNor
Imports IxneLor
Imports LandaVik
Imports TorriRix
Imports TelvaVik
Imports AlreTec
Imports ECTDbClassLibrary.clsAxisPointsDirectoryNode
Imports ECTDbClassLibrary.clsAxisPtsSizesDirectoryNode
Imports ECTDbClassLibrary.clsFixedCharacteristicDirectoryNode
Imports IxdeLio.ELFSymbolSelectionDialog
Imports System.Runtime.Serialization.Formatters.Binary
Imports ECTDbClassLibrary.clsValueTableDirectoryNode
Imports IxdeLio
Imports ECTDbClassLibrary.clsCurveDirectoryNode
Imports ECTDbClassLibrary.clsMapDirectoryNode
Imports ECTDbClassLibrary.clsValueBlockDirectoryNode
Imports TorriRix.ECTMemoryBlockWithBRB

Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents, so any method with a Handles clause on it is detached
    ''' from the old instance and attached to the new one whenever the field is reassigned.
    ''' </summary>
    Friend WithEvents Panel_Scroll As Panel
    Friend WithEvents Panel_UseMaxSize As Panel
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TYPES_LIST As ComboBox
    Friend WithEvents Dimensionslayout As TableLayoutPanel
    ''' <summary>
    ''' This is an IntegerInput like BreakPoint1_Count, so the second break-point count is entered
    ''' as an integer rather than as free text.
    ''' </summary>
    Friend WithEvents BreakPoint2_Count As DevComponents.Editors.IntegerInput
    Friend WithEvents BreakPoint2_CountPlusSign As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents SizeEqual As Label
    Friend WithEvents BreakPoint1_CountPlusSign As Label
    Friend WithEvents BreakPoint1_CountPlusValue As DevComponents.DotNetBar.LabelX
    Friend WithEvents BreakPoint2_CountPlusValue As DevComponents.DotNetBar.LabelX
    Friend WithEvents ValueCountResult As DevComponents.DotNetBar.LabelX
    Friend WithEvents NByteSingleValueMultiplier As DevComponents.DotNetBar.LabelX
    Friend WithEvents SuperEqual As Label
    Friend WithEvents SizeResult As DevComponents.DotNetBar.LabelX
    Friend WithEvents TypeLayout As TableLayoutPanel
    Friend WithEvents Label_Type As Label
    Friend WithEvents EquiSpacedCheckBox As CheckBox
    Friend WithEvents BreakPoint1_Count As DevComponents.Editors.IntegerInput
    Friend WithEvents bp1panel As Panel
    Friend WithEvents bp2panel As Panel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents MainTableLayout As TableLayoutPanel
    Friend WithEvents StatusStrip1 As StatusStrip
    ''' <summary>
    ''' Despite its name, this is a System.Windows.Forms.Timer, so its Tick events run on the UI
    ''' thread and may touch the controls directly.
    ''' </summary>
    Friend WithEvents MainTimerAsTimersTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' The Boolean flags start as False and the index starts at 0 until code assigns them.
    ''' </summary>
    Private _isRebuildingTabs As Boolean
    Private _realTimeSearchEnabled As Boolean
    Private _columnNames As List(Of String)
    Private _isErrorsVisible As Boolean
    Private _isNameChanged As Boolean
    Private _isBreakPointsEnabled As Boolean
    Private _elfVariables As ListaVariabiliElfe
    ''' <summary>
    ''' This field has the same ListaVariabiliElfe type as _elfVariables.
    ''' </summary>
    Private _bruteSearchPanel As ListaVariabiliElfe
    Private _isCalibrationTable As Boolean
    Private _currentErrorIndex As Integer
    ''' <summary>
    ''' The three arrays stay Nothing until assigned, so code must check them before reading a
    ''' length or an element.
    ''' </summary>
    Private _elfDataBuffer As Byte()
    Private _appliedRowStatus As Byte()
    Private _errorRowIndexes As Integer()

#Region "SISTEMARE"

    ''' <summary>
    ''' The constant names and their values differ: Brute_Colonna_VAR_name is "FactoryName" and
    ''' Brute_Colonna_VAR_size is "NByte".
    ''' </summary>
    Public Const Brute_Colonna_VAR_Used As String = "Used"
    Public Const Brute_Colonna_VAR_name As String = "FactoryName"
    Public Const Brute_Colonna_VAR_address As String = "Address"
    Public Const Brute_Colonna_VAR_size As String = "NByte"
    Public Const Brute_Colonna_VAR_ELFVarType As String = "ELFVarType"

#End Region

End Class
End Namespace
