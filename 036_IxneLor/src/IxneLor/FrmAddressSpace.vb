' Implements a dialog for picking one of three address widths: 16, 24 or 32 bits, as indexes 0, 1
' and 2. The caller fills frmAddressSpace_var with FirstAvailableIndex and DefaultIndex and then
' calls CaricoValori before showing the form. The form hands its answer back through that same
' field. OK writes the checked index to ResultIndex. Cancel or Escape sets cancel and ResultIndex
' -1.
Imports LandaVik
Imports GallaNor

Namespace IxneLor
Public Class FrmAddressSpace
#Region "variabili di form"
    Private ReadOnly buffer(100) As Byte

    Private ReadOnly numbytesread As Integer
    Public frmAddressSpace_var As EvneZa.FrmAddressSpace_var_type
#End Region
    Private Sub FrmAddressSpace_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim KeyAscii As Short = CShort(e.KeyCode)
        ' KeyPreview is on, so the form sees key code 27 (Escape) before any focused control, and
        ' it cancels the same way the Cancel button does.
        If KeyAscii = 27 Then
            frmAddressSpace_var.cancel = True
            frmAddressSpace_var.ResultIndex = -1
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Loads the localized captions first, then enables only the widths at or above
    ''' FirstAvailableIndex. For example, 1 disables bit16 only. A value outside 0 to 2 leaves the
    ''' designer's enabled states untouched.
    ''' </summary>
    Public Sub CaricoValori(applicationmenu As DataSet, Linguasel As String)
        Call FormAndControlModule.Carico_lingua_form(applicationmenu, Linguasel, Me, Me.Name, False)
        With frmAddressSpace_var
            'Inizializzo
            Select Case .FirstAvailableIndex
                Case 0
                    bit16.Enabled = True
                    bit24.Enabled = True
                    bit32.Enabled = True
                Case 1
                    bit16.Enabled = False
                    bit24.Enabled = True
                    bit32.Enabled = True
                Case 2
                    bit16.Enabled = False
                    bit24.Enabled = False
                    bit32.Enabled = True
            End Select
            ' Checking one button unchecks the others in the same panel. A DefaultIndex outside 0
            ' to 2 leaves nothing checked.
            Select Case .DefaultIndex
                ' DefaultIndex is applied without regard to FirstAvailableIndex. With
                ' FirstAvailableIndex 2 and DefaultIndex 0, bit16 is disabled but still checked.
                Case 0
                    bit16.Checked = True
                Case 1
                    bit24.Checked = True
                Case 2
                    bit32.Checked = True
            End Select
        End With
    End Sub

    Private Sub FrmAddressSpace_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub FrmAddressSpace_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    ''' <summary>
    ''' Uses the same 0, 1, 2 mapping as DefaultIndex. It does not touch cancel, so cancel keeps
    ''' whatever value the caller gave it.
    ''' </summary>
    Private Sub _comandi_0_Click(sender As Object, e As EventArgs) Handles _comandi_0.Click
        With frmAddressSpace_var
            ' If nothing is checked, ResultIndex keeps its previous value.
            If bit16.Checked Then
                .ResultIndex = 0
            ElseIf bit24.Checked Then
                .ResultIndex = 1
            ElseIf bit32.Checked Then
                .ResultIndex = 2
            End If
        End With
        Me.Close()
    End Sub

    ''' <summary>
    ''' Matches the Escape path; -1 is the value that marks no selection.
    ''' </summary>
    Private Sub _comandi_1_Click(sender As Object, e As EventArgs) Handles _comandi_1.Click
        frmAddressSpace_var.cancel = True
        frmAddressSpace_var.ResultIndex = -1
        Me.Close()
    End Sub
End Class
End Namespace
