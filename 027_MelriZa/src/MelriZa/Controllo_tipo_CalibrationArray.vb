' Declares the state of a Windows Forms user control that implements IDisplayControl, together
' with its designer-style disposal. Dispose releases the component container first and then the
' base control. The remaining members are plain storage with no logic of their own. Until
' something assigns them, numeric fields start at zero, Booleans at False, and arrays and object
' references at Nothing.
#Region " INCLUDE "
Imports ECTDbClassLibrary
Imports TalvaLor
Imports GallaNor
Imports GallaNor.EvneZa
Imports LandaVik
Imports IxneLor
Imports System.ComponentModel
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports ECTSCLibrary
#End Region

#Region " PARTE PRIMA "
Namespace MelriZa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl
    Implements IDisplayControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base class still cleans up even when disposing the
        ' component container throws.
        Try
            ' The container is released only on an explicit Dispose call, when disposing is True,
            ' and is skipped on the finalizer path. The Nothing check covers the case where no
            ' container was ever assigned to the field.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Lets UserControl release its own resources, including the window handle. This runs
            ' last so the components are gone before the control itself.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

#Region " CAMPI "
    Private AnimationGraphics As System.Drawing.Graphics
    Private _breakPointRowIndex As Integer
    Private _breakPointColumnIndex As Integer
    Private _currentCell As System.Windows.Forms.DataGridViewCell
    Private _statusLabel As System.Windows.Forms.Label
    Private LastMouseDownTick As Long
    Private Descriptor As GallaNor.OggettoDescrittoreClass
    Private LastPlusPressTick As Long
    Private LastMinusPressTick As Long
    Private LastPlusActionTick As Long
    Private LastMinusActionTick As Long
    Private DataModified As Boolean
    Private IsReadOnly As Boolean
    Private _allowEditing As Boolean
    Public Event CalibrationArray_MouseDown_SWFMEA As CalibrationArray_MouseDown_SWFMEAEventHandler
    ''' <summary>
    ''' Because this is a Const, its False value is fixed at compile time and copied into any code
    ''' that reads it, including other assemblies. Any branch on it is decided when compiling, and
    ''' changing it means recompiling those callers.
    ''' </summary>
    Public Const modifica_calibrazione_abilitata As Boolean = False
    Public EventsHandling As Boolean
    Public CtrlWinKey As String
    'Stato attivazione animazione
    Public animation_is_active As Boolean
    Public animation_is_available As Boolean
    Private ArrayIndex As Int32
    Private LastKeyTick As Double
    Private tipo_di_comando_bp_1 As Int16
    ''' <summary>
    ''' These public byte arrays are declared without a size, so they stay Nothing until assigned.
    ''' Any caller must check for Nothing before indexing them.
    ''' </summary>
    Public Tabella_array_bp1() As Byte
    Public Tabella_array_bp2() As Byte
    Public Tabella_array_valori() As Byte
    Private ArrayContent As ContenutoArray
    Private IsUpdatingChart As Boolean
    Private _imageList As System.Windows.Forms.ImageList
    Public Stability As LorneNex.ArrayStabilitylevels
    Private Mostra_cursore_corrente As Boolean
    Private IsGridUpdating As Boolean
    Private _activeStripIndex As Integer
    Public colore_linea_cursore As Integer
    Public colore_linea_valorecorrente As Integer
    Public colore_linea_attiva_strip As Integer
    Public colore_linee_disattive_strip As Integer
    ''' <summary>
    ''' This two-dimensional array is also Nothing until it is allocated. HasSavedState starts as
    ''' False, so a reader can test the flag instead of inspecting the array.
    ''' </summary>
    Private SavedValues(,) As Integer
    Private HasSavedState As Boolean
    Private _keyFlagsA As ULong
    Private _keyFlagsB As ULong
    Private _shiftIndex As Integer
    Private _minIndex As Integer
    Private _maxIndex As Integer
    Private _isPointSelected As Boolean
    Private _mapKeyA As ULong
    Private _mapKeyB As ULong
    Private _pvIndex As Integer
    Private _bgIndex As Integer
    Private _depthIndex As Integer
    Private _isZoomed As Boolean
    Private _bitMaskA As ULong
    Private _bitMaskB As ULong
    Private _hoverIndex As Integer
    Private _dragIndex As Integer
    Private _dropIndex As Integer
    Private _isDragging As Boolean
    Private _workIndexA As Integer
    Private _workIndexB As Integer
    Private _byteBuffer() As Byte
    Private _isPendingCommit As Boolean
    Private IsHandlingCommand As Boolean
    Private _exBreakpointActive As Boolean
    Private _scaleIndexA As Integer
    Private _scaleIndexB As Integer
    Private _scaleIndexC As Integer
#End Region

#Region " PROPRIETA' CHARTVAR "
    ''' <summary>
    ''' Despite the region name, these are public fields, not properties. Outside assignments take
    ''' effect directly, with no validation and no change notification.
    ''' </summary>
    Public CURSOREX As Double
    Public CURSOREX_INDEX As Integer
    Public ValGraficoMin As Double
    Public ValGraficoMax As Double
    Public AssexGraficoMin As Double
    Public AssexGraficoMax As Double
    Public ChartVar_animated_pre_C_BP As Integer
    Public ChartVar_animated_pre_R_BP As Integer
    Public ChartVar_animated_pre_C_BP_Val As Double
    Public ChartVar_animated_pre_R_BP_Val As Double
    Public ChartVar_animated_pre_C_Val As Double
    Public ChartVar_animated_pre_R_Val As Double
    Public ChartVar_ValidAnimationPoint As Boolean
    Public ChartVar_animated_C_BP As Integer
    Public ChartVar_animated_R_BP As Integer
    Public ChartVar_animated_C_BP_Val As Double
    Public ChartVar_animated_R_BP_Val As Double
    Public ChartVar_animated_C_Val As Double
    Public ChartVar_animated_R_Val As Double
    Public ChartVar_bp_C_corrente As Integer
    Public ChartVar_bp_R_corrente As Integer
    Public ChartVar_animated_2D_BP As Integer
    Public ChartVar_animated_2D_BP_Val As Double
    Public ChartVar_animated_2D_Val As Double
    Public ChartVar_bp_2D_corrente As Integer
    Public Index_Of_3d_Edit_watermark As Integer
    Public Index_Of_3d_WorkingPoint_watermark As Integer
    Public Index_Of_3d_EditingPointBP1_watermark As Integer
    Public Index_Of_3d_EditingPointBP2_watermark As Integer
    Public Index_Of_3d_WorkingPointBP1_watermark As Integer
    Public Index_Of_3d_WorkingPointBP2_watermark As Integer
    Public extern_current_x_index As Integer
    Public extern_current_z_index As Integer
#End Region

#Region " DEFINIZIONE DELLE PROPRIETA' "
    ''' <summary>
    ''' Starts at zero like the other Integer fields, so zero is what a read returns before any
    ''' assignment.
    ''' </summary>
    Private LastBreakpointKey As Integer
    Public Dati3d As TypeDati3d
#End Region

End Class
End Namespace
#End Region
