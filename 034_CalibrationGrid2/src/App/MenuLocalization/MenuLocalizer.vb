' Keeps the main form's menus and each open calibration editor's menus translated and shown or
' hidden to match the loaded calibrations. Text comes from GallaNor.EvneZa.GetMenuItem, looked up
' in SettingsDataSet by form name, the current LanguageCode and each control's Tag. Visibility
' reads the Calibrations and CalibrationEditors arrays at the same index, and skips entries whose
' ReferenceCalibrationType is True or whose FormLoaded is False. ChangeLanguage runs the whole
' path: it sets the language globals, translates the main form and each loaded editor, then
' reapplies visibility so it acts on items that are already translated.
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports GallaNor.EvneZa
Imports TalvaLor
Imports ECTDbClassLibrary
Imports VallaLin
Imports GallaNor.ECTEnumModule
Imports App.State
Imports App.Security
Imports App.Data
Imports App.Menus
Imports App.Authentication
Imports CalibrationGrid2

Namespace App.MenuLocalization
Module MenuLocalizer


    ''' <summary>
    ''' Settings is enabled only while no loaded, non-reference editor holds a loaded calibration.
    ''' The new-map entries show only when fewer than two non-reference windows are counted, and the
    ''' setup, learn and custom entries also need a nonzero level.
    ''' </summary>
    Public Sub UpdateMainMenuState()

        ' Despite its name, lingua holds a count of windows, not a language.
        Dim lingua As Integer = CalibrationWindowManager.CountNonReferenceWindows()

        CalibrationFlags.AbilitaDisabilitaMenu(False)

        With My.Forms.MainForm

            ' Starts True, and the first editor with a loaded calibration turns it False and ends
            ' the scan. For example, with editors 0 and 1 loaded and only 1 holding a calibration,
            ' the loop stops at 1 and Settings is disabled.
            Dim senza_sicura As Boolean = True

            For I As Short = 0 To UBound(Calibrations)

                If Calibrations(I).ReferenceCalibrationType = False Then
                    If Calibrations(I).FormLoaded = True Then
                        If Calibrations(I).CalibrazioneCaricata = True Then
                            senza_sicura = False
                            Exit For
                        End If
                    End If
                End If

            Next

            .settingsmenu.Enabled = senza_sicura


            .mapmanagermenu2.Visible = True

            .Newmapenginemenu2.Visible = (lingua < 2)
            ' For example, NewMapSetupLevel 0 hides the entry whatever the count, while level 2
            ' with lingua 1 shows it.
            .newmapsetupmenu2.Visible = ((NewMapSetupLevel <> 0) And (lingua < 2))
            .newmaplearnmenu2.Visible = ((NewMapLearnLevel <> 0) And (lingua < 2))
            .newmapcustommenu2.Visible = ((NewMapCustomLevel <> 0) And (lingua < 2))
            .DeletemapSeparator2.Visible = (lingua < 2)


            .aboutmenu2.Visible = True

        End With

    End Sub

    Public Sub UpdateCalibrationMenus()

        Dim lingua As Integer = CalibrationWindowManager.CountNonReferenceWindows()
        Dim indice As Integer

        CalibrationFlags.AbilitaDisabilitaMenu(False)

        For indice = 0 To UBound(Calibrations)

            If Calibrations(indice).ReferenceCalibrationType = False Then
                If Calibrations(indice).FormLoaded = True Then

                    ' This sets Visible on the reference items, and the lines below set their
                    ' Enabled state, so an item can be visible but disabled.
                    Call UpdateReferenceMenuVisibility(indice)

                    With CalibrationEditors(indice)

                        .savemenu_Separator.Visible = Calibrations(indice).CalibrazioneCaricata

                        ' Save needs a loaded calibration whose TabelType is not 1, while Save As
                        ' needs only the loaded calibration.
                        .Savetofilemenu2.Visible = ((Calibrations(indice).CalibrazioneCaricata) And (Calibrations(indice).BasicCalibrationInfo.TabelType <> 1))
                        .Savetofileasmenu2.Visible = Calibrations(indice).CalibrazioneCaricata

                        ' An export menu with no drop-down entries is hidden rather than shown
                        ' empty.
                        .exportmenu.Visible = (.exportmenu.DropDownItems.Count > 0)

                        ' Exactly one of load and unload is enabled, depending on whether a
                        ' reference calibration is loaded.
                        .loadreferencecalibrationmenu.Enabled = (Calibrations(indice).ReferenceCalibrationLoaded = False)
                        .unloadreferencecalibrationmenu.Enabled = (Calibrations(indice).ReferenceCalibrationLoaded = True)

                        .printmenu_Separator.Visible = Calibrations(indice).CalibrazioneCaricata
                        .Printmenu2.Visible = Calibrations(indice).CalibrazioneCaricata
                        .closemenu_Separator.Visible = True
                        .Closemenu2.Visible = True

                    End With

                    Call UpdateReferenceCalibrationLabel(indice)

                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' Translates the main form's DotNetBar buttons using the "frmMainMenu" rows.
    ''' </summary>
    Public Sub RegisterMainMenuLanguage()

        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.mapmanagermenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.Newmapenginemenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.newmapsetupmenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.newmaplearnmenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.newmapcustommenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.deletemapmenu2)

        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.viewmenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.viewoptionsmenu2)
        Call LocalizeButtonText("frmMainMenu", My.Forms.MainForm.alternatetreearrayviewmenu2)

    End Sub



    ''' <summary>
    ''' The editor's File and Edit menus also use "frmMainMenu" rows, not "frmWinEditor" rows.
    ''' indice must be a valid index into CalibrationEditors.
    ''' </summary>
    Public Sub LocalizeCalibrationMenus(indice As Integer)

        With CalibrationEditors(indice)

            Call LocalizeDropDownText("frmMainMenu", .filemenu)
            Call LocalizeMenuItemText("frmMainMenu", .newmenu2)
            Call LocalizeMenuItemText("frmMainMenu", .loadfromfilemenu2)
            Call LocalizeMenuItemText("frmMainMenu", .Reloadmenu)
            Call LocalizeMenuItemText("frmMainMenu", .Savetofilemenu2)
            Call LocalizeMenuItemText("frmMainMenu", .Savetofileasmenu2)
            Call LocalizeMenuItemText("frmMainMenu", .exportmenu)
            Call LocalizeMenuItemText("frmMainMenu", .importmenu)
            Call LocalizeMenuItemText("frmMainMenu", .ECSX_UseFactoryNameAsSearchKeyMenu)
            Call LocalizeMenuItemText("frmMainMenu", .ECSX_UseDisplayIdentifierAsSearchKeyMenu)
            Call LocalizeMenuItemText("frmMainMenu", .CDFX_UseFactoryNameAsSearchKeyMenu)
            Call LocalizeMenuItemText("frmMainMenu", .loadreferencecalibrationmenu)
            Call LocalizeMenuItemText("frmMainMenu", .unloadreferencecalibrationmenu)
            Call LocalizeMenuItemText("frmMainMenu", .Printersetupmenu2)
            Call LocalizeMenuItemText("frmMainMenu", .Printmenu2)
            Call LocalizeMenuItemText("frmMainMenu", .Closemenu2)

            Call LocalizeDropDownText("frmMainMenu", .modificamenu)
            Call LocalizeMenuItemText("frmMainMenu", .copiasolovalorimenu)
            Call LocalizeMenuItemText("frmMainMenu", .incollasolovalorimenu)
            Call LocalizeMenuItemText("frmMainMenu", .copiatuttomenu)
            Call LocalizeMenuItemText("frmMainMenu", .Clonemenu2)

            Call LocalizeToolButtonText("frmMainMenu", .FixArrays)

        End With

    End Sub

    ''' <summary>
    ''' The tooltip is the translated text with every "&amp;" removed, followed directly by the
    ''' given suffix with no separator. For example, "&amp;Save" with " (Ctrl+S)" gives "Save
    ''' (Ctrl+S)".
    ''' </summary>
    Sub SetMenuTooltip(ByVal form As String, ByVal cMenuItem As DevComponents.DotNetBar.ButtonItem, ByVal tooltip As String)

        Dim mItem, Item As String

        ' The control's Tag is the lookup key, and assigning it to a String converts it
        ' implicitly.
        Item = cMenuItem.Tag

        mItem = GallaNor.EvneZa.GetMenuItem(SettingsDataSet, form, LanguageCode, Item, "", Nothing, False)

        cMenuItem.Tooltip = Replace(mItem, "&", "") & tooltip

    End Sub

    ''' <summary>
    ''' Removes every "&amp;" from the text, so the DotNetBar button shows no access key. The
    ''' ToolStrip variants below set the text unchanged, keeping the "&amp;" markers.
    ''' </summary>
    Sub LocalizeButtonText(ByVal form As String, ByVal cMenuItem As DevComponents.DotNetBar.ButtonItem)

        Dim mItem, Item As String


        Item = cMenuItem.Tag

        mItem = GallaNor.EvneZa.GetMenuItem(SettingsDataSet, form, LanguageCode, Item, "", Nothing, False)

        cMenuItem.Text = Replace(mItem, "&", "")

    End Sub

    Sub LocalizeDropDownText(ByVal form As String, ByVal cMenuItem As System.Windows.Forms.ToolStripDropDownButton)

        Dim mItem, Item As String

        Item = cMenuItem.Tag

        mItem = GallaNor.EvneZa.GetMenuItem(SettingsDataSet, form, LanguageCode, Item, "", Nothing, False)

        cMenuItem.Text = mItem

    End Sub

    Sub LocalizeMenuItemText(ByVal form As String, ByVal cMenuItem As System.Windows.Forms.ToolStripMenuItem)

        Dim mItem, Item As String

        Item = cMenuItem.Tag

        mItem = GallaNor.EvneZa.GetMenuItem(SettingsDataSet, form, LanguageCode, Item, "", Nothing, False)

        cMenuItem.Text = mItem

    End Sub

    Sub LocalizeToolButtonText(ByVal form As String, ByVal cMenuItem As System.Windows.Forms.ToolStripButton)

        Dim mItem, Item As String

        Item = cMenuItem.Tag

        mItem = GallaNor.EvneZa.GetMenuItem(SettingsDataSet, form, LanguageCode, Item, "", Nothing, False)

        cMenuItem.Text = mItem

    End Sub


    ''' <summary>
    ''' tag is the language index. Str$ puts a leading space before a non-negative number and Trim$
    ''' removes it, so tag 3 gives " 3" and then "L3". Only index 0 sets DefaultLanguageFlag to 1.
    ''' </summary>
    Sub ChangeLanguage(tag As Integer)

        LanguageCode = "L" & Trim$(Str$(tag))

        LanguageIndex = tag

        If LanguageIndex = 0 Then
            DefaultLanguageFlag = 1
        Else
            DefaultLanguageFlag = 0
        End If

        'CHANGE MENU

        Call RegisterMainMenuLanguage()

        Call UpdateMainMenuState()

        ' The main form's own controls are translated after its menu buttons and menu state are
        ' updated.
        Call FormAndControlModule.Carico_lingua_form(SettingsDataSet, LanguageCode, My.Forms.MainForm, My.Forms.MainForm.Name, False)

        Call StartupModule.UpdateStatusBarUser()

        Dim Indice As Integer

        For Indice = 0 To UBound(Calibrations)

            If Calibrations(Indice).ReferenceCalibrationType = False Then
                If Calibrations(Indice).FormLoaded = True Then

                    Call LocalizeCalibrationMenus(Indice)

                    ' Editors are translated before UpdateCalibrationMenus runs below, which then
                    ' sets visibility on the translated items. Their rows are in frmWinEditor, as
                    ' when an editor is made (CalibC.Construction.vb).
                    Call FormAndControlModule.Carico_lingua_form(SettingsDataSet, LanguageCode, CalibrationEditors(Indice), "frmWinEditor", False)


                End If
            End If

        Next

        ' Runs once after every loaded editor has been translated, so that visibility is set on
        ' the translated items.
        Call UpdateCalibrationMenus()

    End Sub

    ''' <summary>
    ''' ReferenceCalibrationIndex points to another entry in Calibrations. When a reference is
    ''' loaded, that entry's file name fills the field of the "REFERENCE_FILE" text. Otherwise the
    ''' fixed "REFERENCE_LASTCONFIRMEDSTEP" text is shown.
    ''' </summary>
    Public Sub UpdateReferenceCalibrationLabel(indice As Integer)

        Dim VetF(0) As String
        Dim index As Integer = Calibrations(indice).ReferenceCalibrationIndex

        If Calibrations(indice).ReferenceCalibrationLoaded = True Then
            ' Only the file name is kept, so "C:\maps\a.bin" becomes "a.bin".
            VetF(0) = System.IO.Path.GetFileName(Calibrations(index).file_tabella)
            CalibrationEditors(indice).InfoStatusStrip_ReferenceCalibrationLabel.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "REFERENCE_FILE", VetF)
        Else
            CalibrationEditors(indice).InfoStatusStrip_ReferenceCalibrationLabel.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "REFERENCE_LASTCONFIRMEDSTEP", Nothing)
        End If

    End Sub

    ''' <summary>
    ''' The reference items show only when this calibration is loaded and exactly one non-reference
    ''' window exists. When indice_oggetto is above zero, IsVectorMatchingDefault must also return
    ''' True. A value of zero or less skips that check.
    ''' </summary>
    Public Sub UpdateReferenceMenuVisibility(indice As Integer)

        Dim EnableReferenceCalibration As Boolean
        Dim index As Integer

        EnableReferenceCalibration = Calibrations(indice).CalibrazioneCaricata And CalibrationWindowManager.CountNonReferenceWindows() = 1

        If EnableReferenceCalibration = True Then
            index = Calibrations(indice).indice_oggetto
            If index > 0 Then
                If CalibrationGridModule.IsVectorMatchingDefault(indice, index) = False Then
                    EnableReferenceCalibration = False
                End If
            End If
        End If

        With CalibrationEditors(indice)

            .loadreferencecalibrationmenu_separator.Visible = EnableReferenceCalibration
            .loadreferencecalibrationmenu.Visible = EnableReferenceCalibration
            .unloadreferencecalibrationmenu.Visible = EnableReferenceCalibration

        End With

    End Sub

End Module
End Namespace
