' Wraps the WinForms open and save dialogs so callers get the chosen path or paths through a ByRef
' argument, plus a Boolean telling whether the user confirmed. Each function sets up its dialog
' from the given title, folder, default name and extension, derives a filter from the extension
' when none is passed, shows the dialog modally over ownerform and disposes it before returning.
' On cancel the output is set to an empty name.
Option Explicit On

Imports System.Drawing.Design
Imports System.Windows.Forms
Imports LandaVik.StringModule


Public Module DialogModule

    ''' <summary>
    ''' On OK, FileNames holds the trimmed selected path, or every selected path when MultiSelect is
    ''' set. On cancel it becomes a one-element array holding "" and the result is False.
    ''' </summary>
    Public Function ApriFile(ownerform As Form, ByRef FileNames() As String, titolo As String, DefaultName As String, DefaultExt As String,
DefaultDirectory As String, Optional filtro As String = "", Optional MultiSelect As Boolean = False) As Boolean
        Dim objApriFile As OpenFileDialog

        ' Creatore di oggetti: se non funziona chdAPriFile è NOTHING di default
        objApriFile = New OpenFileDialog

        ' An empty extension becomes *, which makes the default filter File * (*.*)|*.*.
        If DefaultExt = "" Then DefaultExt = "*"
        With objApriFile
            ' Directory iniziale
            .InitialDirectory = DefaultDirectory
            ' Nome del file
            .FileName = DefaultName
            ' Titolo della finestra
            .Title = titolo
            ' Default extension
            .DefaultExt = DefaultExt
            'Multiselect
            .Multiselect = MultiSelect
        End With

        ' Filtro di default
        If filtro = "" Then
            objApriFile.Filter = "File " & DefaultExt & " (*." & DefaultExt & ")|*." & DefaultExt
        Else
            objApriFile.Filter = filtro
        End If

        ' Cartella di default del programma
        objApriFile.RestoreDirectory = True

        ' Mostra la finestra; attende la scelta dell'utente
        If objApriFile.ShowDialog(ownerform) = DialogResult.OK Then
            If MultiSelect = False Then
                ReDim FileNames(0)
                ' Carica il nome del file
                FileNames(0) = Trim(objApriFile.FileName)
            Else
                ' FileNames is resized to the number of selections before the copy, so no entries
                ' from the caller's earlier array remain past them.
                ReDim Preserve FileNames(objApriFile.FileNames.Length - 1)
                Array.Copy(objApriFile.FileNames, FileNames, objApriFile.FileNames.Length)
            End If
            ApriFile = True
        Else
            ReDim FileNames(0)
            FileNames(0) = ""
            ApriFile = False
        End If

        ' Toglie la finestra
        objApriFile.Dispose()
    End Function

    ''' <summary>
    ''' Sets FileName to the trimmed chosen path and returns True on OK, or sets it to "" and
    ''' returns False on cancel.
    ''' </summary>
    Public Function SalvaFile(ownerform As Form, ByRef FileName As String, titolo As String,
DefaultName As String, DefaultExt As String,
DefaultFilter As String, DefaultDirectory As String, Optional OverwritePrompt As Boolean = False) As Boolean

        Dim objSalvaFile As SaveFileDialog
        Dim OkExt As Boolean

        ' Creatore di oggetti
        objSalvaFile = New SaveFileDialog

        OkExt = True
        objSalvaFile.DefaultExt = DefaultExt

        objSalvaFile.InitialDirectory = DefaultDirectory

        ' Nome del file
        Try
            ' Only the base name of DefaultName is kept and DefaultExt is appended, so report.old
            ' with extension txt is offered as report.txt. An exception here leaves the file name
            ' unset rather than ending the call.
            objSalvaFile.FileName = System.IO.Path.GetFileNameWithoutExtension(DefaultName)
            If DefaultExt <> "" Then
                objSalvaFile.FileName = objSalvaFile.FileName & "." & DefaultExt
            End If
        Catch
        End Try

        objSalvaFile.Title = titolo

        objSalvaFile.Filter = If(DefaultExt = "", "File * (*.*)|*.*", "File " & DefaultExt & " (*." & DefaultExt & ")|*." & DefaultExt)
        Dim startexclu As Integer
        Dim endexclu As Integer
        ' Filtro di default
        If DefaultFilter <> "" Then
            objSalvaFile.Filter = DefaultFilter

            Dim iFiltro As Integer = 0
            Dim start As Integer = 1

            Do
                Dim stringa As String = ""
                ' Each pass asks for the text between "(*." and ")|" from position start, counting
                ' entries in iFiltro. The first entry equal to DefaultExt, ignoring case, becomes
                ' FilterIndex, which is 1-based. The loop stops on an empty result or when
                ' startexclu is below 1, and otherwise resumes after endexclu.
                Call EstrapolaStringaFraDelimitatori(start, DefaultFilter, "(*.", ")|", stringa, startexclu, endexclu, StringComparison.Ordinal)
                If stringa = "" Then Exit Do

                iFiltro = iFiltro + 1
                If stringa.ToUpper = DefaultExt.ToUpper Then
                    objSalvaFile.FilterIndex = iFiltro
                    Exit Do
                End If

                If startexclu < 1 Then Exit Do
                start = endexclu + 1
            Loop

        End If

        ' The dialog accepts a path whose folder does not exist, and AddExtension appends
        ' DefaultExt to a typed name that has no extension.
        objSalvaFile.CheckPathExists = False
        ' Appende l'estensione se non già specificato
        objSalvaFile.AddExtension = True
        ' Cartella di Default del programma
        objSalvaFile.RestoreDirectory = True

        objSalvaFile.OverwritePrompt = OverwritePrompt

        ' Mostra la finestra di dialogo: attende la scelta dell'utente.
        If objSalvaFile.ShowDialog(ownerform) = DialogResult.OK Then

            ' Carica il nome
            OkExt = True
            FileName = Trim(objSalvaFile.FileName)
            SalvaFile = True
        Else
            FileName = ""
            SalvaFile = False
        End If

        ' Toglie la finestra
        objSalvaFile.Dispose()

    End Function

End Module
