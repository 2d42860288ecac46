' Declares the designer half of a Windows Forms dialog for setting up printed output. It holds
' controls for printer, font, margins, a text file path, group selection, letter filters, sort
' order, separator and column count, exported sections and identifiers, plus a PrintDocument and a
' PrintPreviewDialog. Because the fields are WithEvents, handlers in the other half of the partial
' class can bind to them with Handles clauses. Dispose releases the component container along with
' the form.
Namespace PrintSetup
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PrinterSetupForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container that Dispose releases; when it is still Nothing, that step is skipped.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to this dialog's events.
    ''' </summary>
    Public _fontDialog As System.Windows.Forms.FontDialog
    ''' <summary>
    ''' The class is Friend, so these Public fields are reachable only from inside the same
    ''' assembly, just like the Friend fields below.
    ''' </summary>
    Public WithEvents PrintPreview As System.Windows.Forms.Button
    Public WithEvents RIGHT_MARG As System.Windows.Forms.TextBox
    Public WithEvents Font_scelto As System.Windows.Forms.TextBox
    Public WithEvents Stampante_Scelta As System.Windows.Forms.TextBox
    Public WithEvents Command4 As System.Windows.Forms.Button
    Public WithEvents LEFT_MARG As System.Windows.Forms.TextBox
    Public WithEvents BOTTOM_MARG As System.Windows.Forms.TextBox
    Public WithEvents TOP_MARG As System.Windows.Forms.TextBox
    Public WithEvents nome_file_testo As System.Windows.Forms.TextBox
    Public WithEvents BrowseTextFile As System.Windows.Forms.Button
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents _Option1_1 As System.Windows.Forms.RadioButton
    Friend WithEvents _Option1_0 As System.Windows.Forms.RadioButton
    Friend WithEvents _txt0_5 As System.Windows.Forms.Label
    Friend WithEvents _txt0_4 As System.Windows.Forms.Label
    Friend WithEvents _txt0_3 As System.Windows.Forms.Label
    Friend WithEvents _txt0_2 As System.Windows.Forms.Label
    Friend WithEvents outputdevice As System.Windows.Forms.GroupBox
    Friend WithEvents DataAreSortedByVariable As System.Windows.Forms.CheckBox
    Friend WithEvents DataAreSortedByGroup As System.Windows.Forms.CheckBox
    Friend WithEvents order As System.Windows.Forms.GroupBox
    Friend WithEvents _Check2_0 As System.Windows.Forms.CheckBox
    Friend WithEvents separatore As System.Windows.Forms.TextBox
    Friend WithEvents _txt0_1 As System.Windows.Forms.Label
    Friend WithEvents tableformat As System.Windows.Forms.GroupBox
    Friend WithEvents _lettere_incluse_2 As System.Windows.Forms.TextBox
    Friend WithEvents _lettere_incluse_1 As System.Windows.Forms.TextBox
    Friend WithEvents _lettere_incluse_0 As System.Windows.Forms.TextBox
    Friend WithEvents _txt0_0 As System.Windows.Forms.Label
    Friend WithEvents filter As System.Windows.Forms.GroupBox
    Friend WithEvents gruppi As System.Windows.Forms.ComboBox
    Friend WithEvents Export_Maps As System.Windows.Forms.CheckBox
    Friend WithEvents Export_Curves As System.Windows.Forms.CheckBox
    Friend WithEvents Export_Values As System.Windows.Forms.CheckBox
    Friend WithEvents Export_Limits As System.Windows.Forms.CheckBox
    Friend WithEvents gruppoDaStampare As System.Windows.Forms.Label
    Friend WithEvents sections As System.Windows.Forms.GroupBox
    Friend WithEvents CancelCommand As System.Windows.Forms.Button
    Friend WithEvents PrintData As System.Windows.Forms.Button
    Friend WithEvents tuttiigruppi As System.Windows.Forms.Label
    ''' <summary>
    ''' The column count uses the integer editor from the DevComponents library, not a standard
    ''' TextBox, so the project must reference that library.
    ''' </summary>
    Friend WithEvents Colonne As DevComponents.Editors.IntegerInput
    Friend WithEvents MainParametersLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents identifier As System.Windows.Forms.GroupBox
    Friend WithEvents id_factoryname As System.Windows.Forms.CheckBox
    Friend WithEvents id_displayid As System.Windows.Forms.CheckBox
    Friend WithEvents id_description As System.Windows.Forms.CheckBox
    Friend WithEvents CommandGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' WithEvents lets a PrintPage handler attach through Handles, so the document can be rendered
    ''' both by printing and by the preview dialog.
    ''' </summary>
    Friend WithEvents PrintDocumentVar As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Private state fields with no designer wiring; the only code shown that reads any of them is
    ''' the Dispose override, which uses just _components.
    ''' </summary>
    Private _hasChanges As Boolean
    ''' <summary>
    ''' The reader is not added to _components, so the Dispose below does not close it.
    ''' </summary>
    Private _previewReader As System.IO.StreamReader
    Private _fontNameText As String
    Private _xmlDirectory As String
    Private _xsltDirectory As String
    Private _printFile As String
    Private _lastFileName As String
    Private _separatorText As String
    Private _currentText As String
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog

	'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal e As Boolean)
        ' True means Dispose was called from code rather than from the finalizer, so managed
        ' objects such as the container may still be touched.
        If e Then
			If Not (_components Is Nothing) Then
				_components.Dispose()
			End If
		End If
		' Runs on both paths so the base form always releases its handle and child controls.
		MyBase.Dispose(e)
    End Sub

End Class
End Namespace
