' Shows the name, description and full path of the database that belongs to one form slot. The
' caller sets windowindex before the form loads. Load applies the language texts and reads the
' description from the first record of the WinCfgInfo table. The form closes on Esc, on the OK
' button, or when the timer finds either of two display flags set.
Imports IxneLor.FormAndControlModule
Imports App.Devices
Imports AppState

Namespace MelriZa
Public Class frmWprop


    Public windowindex As Integer
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim check As Boolean


        Carico_lingua_form(MdiController.LanguageDataSet, DisplayState.TitleText, Me, Me.Name, False)
        Dim index As Int16
        ' windowindex is narrowed to Int16 here, and a value below 0 leaves the labels as
        ' designed.
        index = windowindex
        If index > -1 Then

            Dim DatabaseFullName As String
            ' Path, name and extension are trimmed and joined with a single backslash. The
            ' extension is appended directly, so it has to carry its own leading dot.
            DatabaseFullName = Trim(DisplayState.FormStates(index).Databasepath) & "\" & Trim(DisplayState.FormStates(index).DatabaseName) & Trim(DisplayState.FormStates(index).DatabaseExtension)
            ' When the file is missing, the labels are skipped and no error is shown.
            If System.IO.File.Exists(DatabaseFullName) Then
                Dim exampleDb As New LorneDor.EFITBaseNET
                Dim encoding = System.Text.Encoding.UTF8
                LorneDor.ELVENODbModule.ELVENODbOpen(exampleDb, DatabaseFullName, check, "", False, False)
                exampleDb.ELVENODtbSetActiveTable("WinCfgInfo", 0, False)
                Value0Label.Text = Trim(DisplayState.FormStates(index).DatabaseName)
                Value1Label.Text = exampleDb.ELVENODtbTableRecordSet("Descrizione")                'Descrizione
                Value2Label.Text = DatabaseFullName
                exampleDb.Dispose()
            End If

        End If


    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()


        End Select

    End Sub


    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        Me.Close()
    End Sub

    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick

        ' Or evaluates both flags, and the form closes on the first tick where either one is set.
        If DisplayState.Is_ShowProjectBrothersButtonActive Or DisplayState.IsRightToLeft Then Me.Close()

    End Sub
End Class
End Namespace
