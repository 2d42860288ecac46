Imports GallaNor.CommonModuleAC
Imports MelriZa

Namespace ControlSelection
''' <summary>
''' Each routine calls Select() inside a Try, so any exception from selecting is only logged through
''' SuperDebugPrint and never reaches the caller. The arguments are ByRef but are never reassigned.
''' </summary>
Module SelectionHelper

#Region "Public Procedure"
    'processo che ridà il focus al toolstripitem passato, entra in errore se invocato due volte di seguito
    Public Sub SafeSelectToolStripItem(ByRef Contr As ToolStripItem)
        Try
            Contr.Select()
        Catch ex As Exception
            ' Only the message is logged. The stack trace is dropped.
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus al toolstripTextbox passato
    Public Sub SafeSelectToolStripTextBox(ByRef Contr As ToolStripTextBox)
        Try
            Contr.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus alla form passata
    Public Sub SafeSelectForm(ByRef frm As Form)
        Try
            frm.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as SafeSelectForm, typed to frmMDI.
    ''' </summary>
    Public Sub SafeSelectMdiForm(ByRef frm As frmMDI)
        Try
            frm.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus ad una textbox passata
    Public Sub SafeSelectTextBox(ByRef txb As TextBox)
        Try
            txb.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus ad una listbox passata
    Public Sub SafeSelectListBox(ByRef lst As ListBox)
        Try
            lst.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus ad una button passata
    Public Sub SafeSelectButton(ByRef bttn As Button)
        Try
            bttn.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
    'processo che ridà il focus ad una datagridview passata
    Public Sub SafeSelectDataGridView(ByRef DBGrid As DBDataGridView)
        ' Same pattern as the other Safe* routines, typed to DBDataGridView.
        Try
            DBGrid.Select()
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            'ok, non faccio niente, perchè l'errore nasce dal fatto che il controllo era già selezionato 
            'quando chiamo Select()
        End Try
    End Sub
#End Region

End Module
End Namespace
