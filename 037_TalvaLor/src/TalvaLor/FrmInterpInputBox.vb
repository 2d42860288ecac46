' A modal dialog for editing the two values VALORE_RC1 and VALORE_RC2 of an interpolation. It
' shows the range end points as labels and checks both entries against val_min and val_max. The
' caller passes the data in with CaricaDati before the form loads, and reads it back with
' RecuperaDati after the form closes. The cancel flag is cleared on each load and set again by
' Escape or Annulla. OK writes the entries back only when both pass the range check.
Imports GallaNor
Imports LandaVik

Namespace TalvaLor
Public Class FrmInterpInputBox
    ''' <summary>
    ''' These four fields are filled by CaricaDati and read by Load, the validation code and the
    ''' message box call.
    ''' </summary>
    Dim qvw_frm_menu_global As DataSet
    Dim cfg_frm_lingua_menu_global As DataSet
    Dim linguaselstringid As String
    Dim DatiInterpolazione As GallaNor.EvneZa.DatiInterpolazioneType

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        '
        'richiamata per la procedura  di Windows Forms
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must run before the form is shown, because frmInputBox_Load reads every one of these fields.
    ''' </summary>
    Public Sub CaricaDati(ByVal IN_ApplicationMenu As DataSet, ByVal IN_CommonMenu As DataSet, ByVal IN_LinguaSelStringID As String, ByVal IN_DatiInterpolazione As GallaNor.EvneZa.DatiInterpolazioneType)
        qvw_frm_menu_global = IN_ApplicationMenu
        cfg_frm_lingua_menu_global = IN_CommonMenu
        linguaselstringid = IN_LinguaSelStringID
        DatiInterpolazione = IN_DatiInterpolazione
    End Sub

    ''' <summary>
    ''' Hands back the stored data, including the edited values and the cancel flag. Call it once
    ''' the form has closed.
    ''' </summary>
    Public Sub RecuperaDati(ByRef _DatiInterpolazione As GallaNor.EvneZa.DatiInterpolazioneType)
        _DatiInterpolazione = DatiInterpolazione
    End Sub

    Private Sub frmInputBox_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        ' This key is only seen because Load sets KeyPreview. It has the same effect as Annulla.
        If KeyCode = System.Windows.Forms.Keys.Escape Then
            DatiInterpolazione.cancel = True
            Me.Close()
        End If

    End Sub

    Private Sub frmInputBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'AGGIORNA MESSAGGI IN LINGUA SELEZIONATA
        IxneLor.FormAndControlModule.Carico_lingua_form(qvw_frm_menu_global, linguaselstringid, Me, Me.Name, False)

        Me.KeyPreview = True    'SERVE PER CATTURARE L'ESC DI CHIUSURA

        With DatiInterpolazione
            If .AsseCondiviso = True Then
                'ASSE INTERPOLAZIONE
                _ValoreBP1RC1_0.Visible = True
                _ValoreBP1RC2_0.Visible = True
                _ValoreBP2RC1_0.Visible = False
                _ValoreBP2RC2_0.Visible = False
                _ValoreBP1RC1_1.Visible = True
                _ValoreBP1RC2_1.Visible = True
                _ValoreBP2RC1_1.Visible = False
                _ValoreBP2RC2_1.Visible = False
            Else
                'PROFILI RADIALI
                _ValoreBP1RC1_0.Visible = True
                _ValoreBP1RC2_0.Visible = True
                _ValoreBP2RC1_0.Visible = True
                _ValoreBP2RC2_0.Visible = True
                _ValoreBP1RC1_1.Visible = True
                _ValoreBP1RC2_1.Visible = True
                _ValoreBP2RC1_1.Visible = True
                _ValoreBP2RC2_1.Visible = True
            End If

            ' Reset on every load, so the flag is True only after Escape or Annulla.
            .cancel = False
        End With


        Dim valore As Double
        valore = DatiInterpolazione.Valore_BP1RC(0)
        _ValoreBP1RC1_0.Text = DatiInterpolazione.VarName_BP1RC1
        ' With a shared axis the labels show RigCell1 and RigCell2 instead of the formatted end
        ' values.
        If DatiInterpolazione.AsseCondiviso = True Then
            _ValoreBP1RC1_1.Text = NUM_to_STRINGA_decimali_significativi(DatiInterpolazione.RigCell1, 0, ".")
        Else
            _ValoreBP1RC1_1.Text = Trim(FORMATTA_VALORE(valore, DatiInterpolazione.Formato_BP1))
        End If

        valore = DatiInterpolazione.Valore_BP1RC(UBound(DatiInterpolazione.Valore_BP1RC))
        _ValoreBP1RC2_0.Text = DatiInterpolazione.VarName_BP1RC2
        If DatiInterpolazione.AsseCondiviso = True Then
            _ValoreBP1RC2_1.Text = NUM_to_STRINGA_decimali_significativi(DatiInterpolazione.RigCell2, 0, ".")
        Else
            _ValoreBP1RC2_1.Text = Trim(FORMATTA_VALORE(valore, DatiInterpolazione.Formato_BP1))
        End If


        ' Only when tipondim is 2 are the BP2 end points filled and shown; otherwise all four BP2
        ' labels are hidden.
        If DatiInterpolazione.OggettoInModifica.tipondim = 2 Then
            'Caso in cui il commento da cambiare è in un profilo radiale
            valore = DatiInterpolazione.Valore_BP2RC(0)
            _ValoreBP2RC1_0.Text = DatiInterpolazione.VarName_BP2RC1
            _ValoreBP2RC1_1.Text = Trim(FORMATTA_VALORE(valore, DatiInterpolazione.Formato_BP2))

            valore = DatiInterpolazione.Valore_BP2RC(UBound(DatiInterpolazione.Valore_BP2RC))
            _ValoreBP2RC2_0.Text = DatiInterpolazione.VarName_BP2RC2
            _ValoreBP2RC2_1.Text = Trim(FORMATTA_VALORE(valore, DatiInterpolazione.Formato_BP2))

            _ValoreBP2RC1_0.Visible = True
            _ValoreBP2RC1_1.Visible = True
            _ValoreBP2RC2_0.Visible = True
            _ValoreBP2RC2_1.Visible = True
        Else
            _ValoreBP2RC1_0.Visible = False
            _ValoreBP2RC1_1.Visible = False
            _ValoreBP2RC2_0.Visible = False
            _ValoreBP2RC2_1.Visible = False
        End If


        'Prompt messaggio per l'utente
        Prompt.Text = Trim(DatiInterpolazione.Prompt)

        TestoRC1.Text = Trim(FORMATTA_VALORE(DatiInterpolazione.VALORE_RC1, DatiInterpolazione.Formato_VALORI))
        ' Selecting the whole text means the user's first keystroke replaces the proposed value.
        TestoRC1.SelectionStart = 0
        TestoRC1.SelectionLength = Len(TestoRC1.Text)

        TestoRC2.Text = Trim(FORMATTA_VALORE(DatiInterpolazione.VALORE_RC2, DatiInterpolazione.Formato_VALORI))
        TestoRC2.SelectionStart = 0
        TestoRC2.SelectionLength = Len(TestoRC2.Text)

    End Sub


    Private Sub frmInputBox_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Cancel is written back unchanged, so this handler never stops the form from closing.
        eventArgs.Cancel = Cancel
    End Sub


    Private Sub TestoRC1_TextChanged(sender As Object, e As EventArgs) Handles TestoRC1.TextChanged
        ' Val reads only the leading number, with '.' as the decimal separator. Text with no
        ' leading number gives 0, so it is checked as 0.
        Dim test_value As Double = Val(TestoRC1.Text)

        ' Both bounds are formatted with Formato_VALORI and parsed back, so the check runs against
        ' the bounds as displayed, with a tolerance of 1e-8. The text turns red when either
        ' comparison reports a value outside the range.
        If ConfrontoTollerante(test_value, DirezioniCOnfronto.maggiore, Val(FORMATTA_VALORE(DatiInterpolazione.val_min, DatiInterpolazione.Formato_VALORI)), 0.00000001) Or ConfrontoTollerante(test_value, DirezioniCOnfronto.minore, Val(FORMATTA_VALORE(DatiInterpolazione.val_max, DatiInterpolazione.Formato_VALORI)), 0.00000001) Then
            TestoRC1.ForeColor = Color.Red
        Else
            TestoRC1.ForeColor = Color.Black
        End If
    End Sub

    Private Sub TestoRC2_TextChanged(sender As Object, e As EventArgs) Handles TestoRC2.TextChanged
        ' Same range test as TestoRC1, with the formatted bounds computed first.
        Dim min As Double = Val(FORMATTA_VALORE(DatiInterpolazione.val_min, DatiInterpolazione.Formato_VALORI))
        Dim max As Double = Val(FORMATTA_VALORE(DatiInterpolazione.val_max, DatiInterpolazione.Formato_VALORI))
        Dim test_value As Double = Val(TestoRC2.Text)

        If ConfrontoTollerante(test_value, DirezioniCOnfronto.maggiore, min, 0.00000001) Or ConfrontoTollerante(test_value, DirezioniCOnfronto.minore, max, 0.00000001) Then
            TestoRC2.ForeColor = Color.Red
        Else
            TestoRC2.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Applies the same two-bound test to both boxes and returns False if either one fails. OK uses
    ''' it to decide whether to commit the values.
    ''' </summary>
    Public Function ControlloValoriInseriti() As Boolean
        Dim val_ok As Boolean = True
        Dim min As Double = Val(FORMATTA_VALORE(DatiInterpolazione.val_min, DatiInterpolazione.Formato_VALORI))
        Dim max As Double = Val(FORMATTA_VALORE(DatiInterpolazione.val_max, DatiInterpolazione.Formato_VALORI))
        Dim test_value As Double
        test_value = Val(TestoRC1.Text)
        If ConfrontoTollerante(test_value, DirezioniCOnfronto.maggiore, min, 0.00000001) Or ConfrontoTollerante(test_value, DirezioniCOnfronto.minore, max, 0.00000001) Then
            val_ok = False
        End If
        test_value = Val(TestoRC2.Text)
        If ConfrontoTollerante(test_value, DirezioniCOnfronto.maggiore, min, 0.00000001) Or ConfrontoTollerante(test_value, DirezioniCOnfronto.minore, max, 0.00000001) Then
            val_ok = False
        End If
        Return val_ok
    End Function

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_0.Click
        If ControlloValoriInseriti() Then
            ' Both values are stored only after both pass the check. cancel stays False from Load,
            ' which marks the dialog as confirmed.
            DatiInterpolazione.VALORE_RC1 = Val(TestoRC1.Text)
            DatiInterpolazione.VALORE_RC2 = Val(TestoRC2.Text)
            Me.Close()
        Else
            Dim args() As String = {}
            ' On failure the form stays open and message 156 is shown with an empty argument list.
            Filtered_Gestione_MsgBox(Me, qvw_frm_menu_global, cfg_frm_lingua_menu_global, linguaselstringid, MsgBoxStyle.OkOnly, 156, args)
        End If
    End Sub

    Private Sub Annulla(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_1.Click
        ' Delegates to the public Annulla, so code outside the form can cancel in exactly the same
        ' way.
        Annulla()
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

    End Sub

    ''' <summary>
    ''' Sets the flag before closing, so a caller reading RecuperaDati after close sees the
    ''' cancellation.
    ''' </summary>
    Public Sub Annulla()
        DatiInterpolazione.cancel = True
        Me.Close()
    End Sub

    Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSelStringID As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult
        ' Adds the application title as the caption and forwards everything else unchanged.
        Return IxneLor.Dialogs.Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSelStringID, tipo, ID, Arg)
    End Function
End Class
End Namespace
