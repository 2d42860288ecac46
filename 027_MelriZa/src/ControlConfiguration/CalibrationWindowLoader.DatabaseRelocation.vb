' Saves a display's layout into its database file, optionally first copying that file under a new
' name or saving it under a name the user picks. Input dialogs and confirmations run first, and
' cancelling any of them exits before anything is written. The chosen folder and name then feed
' the layout writers. The form is then reloaded and its database is reopened or switched, and the
' active tab is refreshed when the target counts as new.
Imports System.Windows
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid


Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' If both flags are set, the copy runs first and the save-as then starts from the copied
    ''' folder and name.
    ''' </summary>
    Public Sub RelocateDatabase(ByVal displayIndex As Short,
                                       Optional ByVal saveAs As Boolean = False,
                                      Optional ByVal createCopy As Boolean = False)


        Dim dbFullPath As String
        Dim cancelled As Boolean
        Dim dbExists As Boolean
        Dim snapshotTaken As Boolean
        Dim dbFolder As String
        Dim dbName As String
        Dim newFolder As String
        Dim newDbPath As String
        Dim newName As String
        Dim chosenName As String
        Dim dbExtension As String
        Dim folderSuffix As String
        Dim answer As MsgBoxResult
        Dim nomeStartMdb As String
        Dim reopenDatabase As Boolean

        ' The bitmap is captured before any dialog opens, so it shows the form as it was, and it
        ' is passed to both layout writers.
        Dim snapshot As Bitmap = Nothing

        'aggiunta 23/02/06 x evitare richiesta ad ogni variazione permessi
        snapshotTaken = AppState.DisplayState.DisplayForms(displayIndex).TryCaptureBitmap(snapshot)

        reopenDatabase = False
        'fine agg.

        dbFolder = Trim(AppState.DisplayState.FormStates(displayIndex).Databasepath)
        dbName = Trim(AppState.DisplayState.FormStates(displayIndex).DatabaseName)
        dbExtension = Trim(AppState.DisplayState.FormStates(displayIndex).DatabaseExtension)
        nomeStartMdb = dbName
        ' For example, folder "C:\D\PLANT.WIN", name "PLANT" and extension ".WDB" give
        ' "C:\D\PLANT.WIN\PLANT.WDB".
        dbFullPath = dbFolder & "\" & dbName & dbExtension
        dbExists = System.IO.File.Exists(dbFullPath)

        ' Each database lives in a sibling folder named after it: ".WDB" maps to a ".WIN" folder,
        ' ".CDB" to ".CWD", and any other extension gets no suffix.
        If createCopy Then
            folderSuffix = ""
            If dbExtension = ".WDB" Then
                folderSuffix = ".WIN"
            ElseIf dbExtension = ".CDB" Then
                folderSuffix = ".CWD"
            End If

            ' The prompt repeats until the name passes the check and its folder does not exist
            ' yet. An empty name or Cancel leaves without changes.
            Do
                Dim args() As String = {}
                newName = Trim(UCase(Dialogs.CommonHelpers.ShowInputBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, 0, args, dbName, "", cancelled, False)))
                If newName = "" Or cancelled Then Exit Sub
                If Not CalibrationOptions.ActiveTabTracker.CheckNomeFile(newName) Then
                    Dim args1() As String = {}
                    Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 21, args1)
                Else
                    ' The last Len(dbName)+4 characters are cut from the folder, which assumes it
                    ' ends with the name plus a four-character suffix. "C:\D\PLANT.WIN" with
                    ' "PLANT" (5+4=9) becomes "C:\D\", and then "C:\D\NEW.WIN".
                    newFolder = Left(dbFolder, Len(dbFolder) - Len(dbName) - 4) & newName & folderSuffix
                    If System.IO.Directory.Exists(newFolder) Then
                        Dim args1() As String = {}
                        Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.OkOnly, 17, args1)
                    Else
                        System.IO.Directory.CreateDirectory(newFolder)
                        dbFolder = newFolder
                        dbName = newName
                        nomeStartMdb = dbName
                        newDbPath = dbFolder & "\" & dbName & dbExtension
                        ' The folder was just created, so the overwrite flag only matters if the
                        ' file appeared meanwhile. From here on dbFullPath points at the copy.
                        My.Computer.FileSystem.CopyFile(dbFullPath, newDbPath, True)
                        dbFullPath = newDbPath
                        Exit Do
                    End If
                End If
            Loop

            ' The copy is treated as a new database, so the tab refresh at the end runs.
            dbExists = False


        End If
        If saveAs Then
            folderSuffix = ""
            If dbExtension = ".WDB" Then
                folderSuffix = ".WIN"
            ElseIf dbExtension = ".CDB" Then
                folderSuffix = ".CWD"
            End If
            Dim args() As String = {}
            ' Only names accepted by the check leave the loop, and an empty entry or Cancel
            ' aborts.
            Do
                chosenName = Trim(UCase(Dialogs.CommonHelpers.ShowInputBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, 15, args, dbName, "", cancelled, False)))
                chosenName = Trim(chosenName)
                If chosenName = "" Or cancelled Then Exit Sub
            Loop Until CalibrationOptions.ActiveTabTracker.CheckNomeFile(chosenName)
            nomeStartMdb = chosenName
            Dim args1() As String = {nomeStartMdb}
            ' No is the default button, and any answer but Yes aborts before anything is written.
            answer = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 143, args1)
            If answer <> MsgBoxResult.Yes Then Exit Sub

            ' With a four-character extension such as ".WDB", the folder is cut the same way as in
            ' the copy branch. The original file is then copied, overwriting any existing file,
            ' into the new folder.
            If nomeStartMdb <> dbName Then

                'è stato selezionato un nome diverso
                newFolder = Left(dbFolder, Len(dbFolder) - (Len(dbName) + Len(dbExtension))) & nomeStartMdb & folderSuffix
                newDbPath = newFolder & "\" & nomeStartMdb & dbExtension
                ' The overwrite prompt aborts only on No, and any other answer continues.
                If System.IO.File.Exists(newDbPath) Then
                    Dim args2() As String = {" " & newDbPath}
                    answer = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, args2)
                    If answer = MsgBoxResult.No Then Exit Sub
                End If
                If Not System.IO.Directory.Exists(newFolder) Then
                    System.IO.Directory.CreateDirectory(newFolder)
                End If

                'folder e database diversi. si copia tutto
                My.Computer.FileSystem.CopyFile(dbFullPath, newDbPath, True)

                dbFolder = newFolder
                dbName = nomeStartMdb
                dbFullPath = newDbPath
            Else
                ' When the same name is kept, no file is copied. The layout is written in place
                ' and the form reopens its database afterwards.
                If System.IO.File.Exists(dbFullPath) Then

                    Dim args3() As String = {" " & System.IO.Path.GetFileNameWithoutExtension(dbFullPath)}
                    answer = Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, args3)
                    If answer = MsgBoxResult.No Then Exit Sub
                End If
                reopenDatabase = True
            End If
            ' Both save-as branches mark the target as new, so the tab is refreshed at the end.
            dbExists = False

        End If

        ' The progress bar is sized to the object count and stays hidden when the count is zero or
        ' less.
        If AppState.DisplayState.FormStates(displayIndex).QuantitaOggettiFinestra > 0 Then
            App.Devices.MdiController.MdiForm.pazienza.Value = 0
            App.Devices.MdiController.MdiForm.pazienza.Maximum = AppState.DisplayState.FormStates(displayIndex).QuantitaOggettiFinestra
            App.Devices.MdiController.MdiForm.pazienza.Visible = True
        End If

        ' The path is rebuilt because the copy or save-as branches may have changed the folder and
        ' name.
        newDbPath = dbFolder & "\" & dbName & dbExtension
        Call SaveDisplayLayout(displayIndex, newDbPath, saveAs, snapshot, dbExists)
        ' The XML data-window file is written only when XML display management is on, and it gets
        ' the same path and flags.
        If App.Devices.MdiController.ManageDisplayInXml Then
            Call WriteDataWindowFile(displayIndex, newDbPath, saveAs, snapshot, dbExists)
        End If
        App.Devices.MdiController.MdiForm.pazienza.Visible = False


        ' The layout is reloaded after saving, and the modified flag is cleared so the just-saved
        ' state does not count as unsaved.
        AppState.DisplayState.DisplayForms(displayIndex).ReloadLayout()

        'aggiunta 23/02/06 x evitare richiesta ad ogni variazione permessi
        AppState.DisplayState.DisplayForms(displayIndex).DataModified = False
        'fine agg.
        If reopenDatabase Then
            'aggiunta corso inibizione cancellazione archivio

            AppState.DisplayState.DisplayForms(displayIndex).ReopenDatabase()

        Else
            ' Only the copy branch stores the new name and folder in the form state and opens the
            ' copied file. A save-as under a different name leaves the form state as it was.
            If createCopy Then
                AppState.DisplayState.FormStates(displayIndex).DatabaseName = dbName
                AppState.DisplayState.FormStates(displayIndex).Databasepath = dbFolder
                AppState.DisplayState.DisplayForms(displayIndex).OpenDatabase(dbFullPath)

            End If

            UpdateCommandVisibility()
        End If


        CalibrationOptions.ActiveTabTracker.UpdateActiveTab()
        ' dbExists is False after a copy or save-as, or when the original file was missing at the
        ' start.
        If Not dbExists Then
            CalibrationOptions.ActiveTabTracker.RefreshActiveTab(True)

        End If

    End Sub


End Module
End Namespace
