' Designer-side part of a user control that pairs a SuperGrid with a tool strip filter label and
' text box, image lists, tooltips and tab styling providers. Dispose frees the designer component
' container and then always hands off to the base control.
Imports System.ComponentModel
Imports TelvaVik.AlertUI
Imports DorroLio
Imports TorriRix.ArrayColumnsCheck
Imports TorriRix.ArrayHandling
Imports TorriRix.CSVValidationUtils
Imports TorriRix.DBSet
Imports TorriRix.ForegroundWorker
Imports TorriRix.GUISettings
Imports TorriRix.Main_utilities
Imports TorriRix.ModulesElf
Imports TorriRix.SBSetting
Imports TorriRix.StructuresHandling
Imports TorriRix.XMLParser
Imports TorriRix.Globalization
Imports TorriRix.Variables
Imports TorriRix.EditorUtils
Imports TelvaVik.ALertSystem
Imports TorriRix.ImportMain
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports TorriRix
Imports LandaVik.SBLibrary
Imports System
Imports DevComponents.DotNetBar
Imports IxdeLio.MainPanelInterface

Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents TabSchemeProvider1 As SMcMaster.TabSchemeProvider
    Friend WithEvents ArrayImageList As ImageList
    Friend WithEvents TabSchemeProvider2 As SMcMaster.TabSchemeProvider
    ''' <summary>
    ''' The WithEvents declaration lets methods in this class handle the grid's events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents ARRAY_ALL As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents Filterlabel As ToolStripLabel
    Friend WithEvents Filtrato As ToolStripTextBox

    Dim _arrayImages As ImageList
    ''' <summary>
    ''' Declared as Byte, so any stored kind must fall between 0 and 255.
    ''' </summary>
    Dim _arrayKind As Byte
    Public NomeTabella As String 'nome della tabella visualizzata/editata da questo controllo
    ''' <summary>
    ''' Starts as False, so a newly created control reports an uninitialized navigator until code
    ''' sets it.
    ''' </summary>
    Public Navigator_inizializzato As Boolean ' true se il navigator è stato inizializzato

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' AndAlso skips a container that was never created, and disposal runs only on the
            ' explicit Dispose path, not from a finalizer.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base UserControl cleanup still runs if disposing the
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
