' Keeps the main window's compare controls and the 3D value box coloring in step with the
' comparison state stored in ApplicationState.Calibrations. RefreshCompareToolbar picks one
' eligible calibration slot. It shows that slot's memberCompareMode on status bar item 2 and on
' the Compare2 button, or hides both when no slot qualifies. CompareCellValues reads one object's
' value from two calibration slots, formats each the same way, and tints the compared editor's
' BP3D_TEXT box when the two texts differ. Both treat memberCompareMode 0 as comparison off.
Imports App.Data
Imports App.Menus
Imports App.State
Imports CalibrationGrid2
Imports GallaNor
Imports LandaVik

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>
    ''' Only the first slot, in order 0 to 3, that passes every test drives the toolbar; if slots 1
    ''' and 2 both qualify, slot 1's mode is shown and slot 2 is ignored.
    ''' </summary>
    Public Sub RefreshCompareToolbar()
        Dim i As Integer
        Dim investigation_win As Integer

        ' -1 means no slot was found, and it is the value that makes the branch below hide the
        ' compare controls.
        investigation_win = -1

        '''''  controllo che almeno una calibrazione sia caricata
        For i = 0 To 3

            ' Reference calibrations and slots with nothing loaded can never drive the toolbar.
            If (ApplicationState.Calibrations(i).ReferenceCalibrationType = False) AndAlso (ApplicationState.Calibrations(i).CalibrazioneCaricata = True) Then

                ' TabelType must be 0 or 1, and a negative finestra_confronto marks a slot with no
                ' comparison set, so such a slot is skipped.
                If ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Then
                    'solo simula o acq
                    If ApplicationState.Calibrations(i).finestra_confronto >= 0 Then
                        investigation_win = i
                        Exit For
                    End If
                End If
            End If

        Next

        ' The status item, separator and button are hidden together, and Compare2 and
        ' MainToolStripDev are refreshed so the change shows at once.
        If investigation_win = -1 Then
            My.Forms.MainForm.StatusBar.Items(2).Visible = False
            My.Forms.MainForm.separator2.Visible = False
            My.Forms.MainForm.Compare2.Visible = False
            My.Forms.MainForm.Compare2.Refresh()
            My.Forms.MainForm.MainToolStripDev.Refresh()
        Else
            ' Modes map to resource keys and images: 0 uses image 0, modes 2, 4 and 6 (the _VAL
            ' keys) use image 1, and modes 1, 3 and 5 (the _BB keys) use image 2. A mode outside 0
            ' to 6 matches no branch, so the earlier text and image stay while the controls are
            ' still made visible.
            If ApplicationState.Calibrations(investigation_win).memberCompareMode = 4 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_FACTORYNAME_VAL", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(1)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 3 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_FACTORYNAME_BB", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(2)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 6 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_VAL", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_DISPLAYID_VAL", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(1)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 5 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_BB", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_DISPLAYID_BB", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(2)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 2 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_TS_VAL", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_TS_VAL", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(1)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 1 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_TS_BB", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_TS_BB", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(2)
            ElseIf ApplicationState.Calibrations(investigation_win).memberCompareMode = 0 Then
                My.Forms.MainForm.StatusBar.Items(2).Text = MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_COMPARE_OFF", Nothing)
                My.Forms.MainForm.Compare2.Text = MenuTextHelper.GetMenuItemText("frmMDI", "BUTTON_COMPARE_OFF", Nothing)
                My.Forms.MainForm.Compare2.Image = StartupModule.CompareImages.Images(0)
            End If

            ' The tooltip is copied after the branch, so it always matches the status bar text.
            My.Forms.MainForm.Compare2.Tooltip = My.Forms.MainForm.StatusBar.Items(2).Text
            My.Forms.MainForm.separator2.Visible = True
            My.Forms.MainForm.Compare2.Visible = True


            My.Forms.MainForm.Compare2.Refresh()
            My.Forms.MainForm.MainToolStripDev.Refresh()
        End If


    End Sub
    ''' <summary>
    ''' confronto is the slot whose editor box gets colored, indice is the slot it is compared
    ''' against, and indice_oggetto selects the object in each OGGETTI_ARRAY. ori is only ever set
    ''' to True here and never cleared, so a caller can check several cells and learn whether any of
    ''' them differed.
    ''' </summary>
    Public Sub CompareCellValues(confronto As Integer, indice As Integer, indice_oggetto As Integer, ByRef ori As Boolean)
        Dim bandata As Boolean, bandali As Boolean
        Dim valore_dati1, valore_dati2 As Byte, bytearray(3) As Byte
        Dim valore1, VALORE2 As Double
        Dim valore_X1, valore_X2 As UInteger

        ' A negative confronto does nothing, and the next check skips non-3D objects without
        ' touching any color.
        If confronto <= -1 Then Exit Sub

        ' controllo se il grafico e' 3D
        If ApplicationState.Calibrations(confronto).OGGETTI_ARRAY(indice_oggetto).ThreeD_type = False Then Exit Sub

        ' With no partner slot, or with comparison off, the box returns to the normal value color.
        If indice <= -1 Or ApplicationState.Calibrations(confronto).memberCompareMode = 0 Then
            ApplicationState.CalibrationEditors(confronto).BP3D_TEXT.BackColor = LandaVik.LorneNex.COLORE_VALORI
        Else
            Dim strindice1, strindice2 As String
            strindice1 = "" : strindice2 = ""

            ' The With block binds only to confronto's object, while indice's object is spelled
            ' out in full below, so each side is decoded with its own descriptor.
            With ApplicationState.Calibrations(confronto).OGGETTI_ARRAY(indice_oggetto)

                ' Mode 1 compares just the single raw byte at the object's start address as
                ' decimal text, so bytes 12 and 12 count as equal.
                If ApplicationState.Calibrations(confronto).memberCompareMode = 1 Then
                    bandata = CalibrationGridModule.TryReadCalibrationByte(confronto, .byte_inizio.QByte, valore_dati1)
                    valore1 = valore_dati1
                    bandali = CalibrationGridModule.TryReadCalibrationByte(indice, .byte_inizio.QByte, valore_dati2)
                    VALORE2 = valore_dati2
                    strindice1 = CStr(valore_dati1)
                    strindice2 = CStr(valore_dati2)
                Else
                    ' The other modes decode the full value. Raw bytes go into the four-byte
                    ' bytearray, are combined into an integer, are scaled by row 1's Scaling using
                    ' BytesSingolaVar and Signed, and are then formatted with row 1's Format.
                    bandata = CalibrationGridModule.ReadRawBytes(confronto, ApplicationState.Calibrations(confronto).OGGETTI_ARRAY(indice_oggetto), bytearray, ApplicationState.Calibrations(confronto).OGGETTI_ARRAY(indice_oggetto).byte_inizio.QByte)
                    valore_X1 = MathModule.CalcolavaloreDaArray(bytearray)
                    valore1 = .riga(1).Scaling.BintoingDouble_X(CULng(valore_X1), CInt(.BytesSingolaVar), .Signed)
                    Dim FORMATTAZIONE1 As String = .riga(1).Format
                    strindice1 = StringModule.FORMATTA_VALORE(valore1, FORMATTAZIONE1)
                    ' bytearray is shared, so the first value must be fully converted before this
                    ' read overwrites the buffer.
                    bandali = CalibrationGridModule.ReadRawBytes(indice, ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto), bytearray, ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto).byte_inizio.QByte)
                    valore_X2 = MathModule.CalcolavaloreDaArray(bytearray)
                    VALORE2 = ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto).riga(1).Scaling.BintoingDouble_X(CULng(valore_X2), CInt(ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto).BytesSingolaVar), ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto).Signed)
                    Dim FORMATTAZIONE2 As String = ApplicationState.Calibrations(indice).OGGETTI_ARRAY(indice_oggetto).riga(1).Format
                    strindice2 = StringModule.FORMATTA_VALORE(VALORE2, FORMATTAZIONE2)
                End If

            End With


            ' If either read fails, the box color and ori are left as they were.
            If bandata And bandali Then
                ' Equality is decided on the formatted text after both sides pass through
                ' TOGLI_ZERI_INIZIALI_E_FINALI, not on the numeric values.
                If StrComp(StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(strindice1), StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(strindice2)) = 0 Then
                    ApplicationState.CalibrationEditors(confronto).BP3D_TEXT.BackColor = LandaVik.LorneNex.COLORE_VALORI
                Else
                    ' The difference color depends on confronto's finestra_confronto, and ori
                    ' tells the caller that at least one cell differed.
                    ApplicationState.CalibrationEditors(confronto).BP3D_TEXT.BackColor = GetDifferenceColor(ApplicationState.Calibrations(confronto).finestra_confronto)
                    ori = True
                    Exit Sub
                End If
            End If
        End If

    End Sub

End Module
End Namespace
