' Keeps the properties form in step with the display: it enlarges control fonts to a minimum
' scaled size, builds the window title from the active calibration window and the selected
' control, resets the form's state flags, and colours, bolds or unlocks rows of BitGrid,
' ScalingGrid and CalibrationGrid according to the control's format and the conversion or
' correction type picked in combo cells. Grid rows are reached by fixed indices and the value
' column by _valueColumnIndex, so these methods rely on every grid keeping that row layout.
' EnabledRow is the shared guard that treats a missing or hidden row as unusable before most row
' edits. TrovaFormat and HandleStatusChanged both end by refreshing the title, so the title tracks
' selection and status changes.
Imports BRISATIXCommLibrary
Imports GallaNor

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm


    ''' <summary>
    ''' Font pass over every control gathered by ControlsCollection: a font is only ever enlarged,
    ''' never shrunk. With a target size of 10 a control at 8.25 gets a new 10-point font in the
    ''' same family, while a control at 12 keeps its font.
    ''' </summary>
    Private Sub TrovaFormat(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim FontSize As Single
        Dim t2 As Type, Ctl As Control
        Dim allcontrols As ControlsCollection
        FontSize = FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor)
        allcontrols = New ControlsCollection(Me)
        For Each Ctl In allcontrols.Controls
            t2 = Ctl.GetType()
            ' Reflection check that the control's type exposes a Font property before its font is
            ' read or replaced.
            If t2.GetProperty("Font") IsNot Nothing Then
                If FontSize > Ctl.Font.Size Then
                    Ctl.Font = New Font(Ctl.Font.FontFamily, FontSize)
                End If
            End If
        Next
        allcontrols = Nothing
        ' The title and the two button captions are refreshed after the font pass, so they are
        ' drawn at the new size; the localized captions are trimmed of surrounding spaces.
        SetFormTitleBasedOnSelectedControlSituation()
        apply_command.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmProp", "APPLY_COMMAND", Nothing))
        exit_Command.Text = Trim(App.Devices.MdiController.GetLocalizedText("frmProp", "EXIT_COMMAND", Nothing))
    End Sub
    ''' <summary>
    ''' Builds the title as "&lt;active calibration window title&gt;:  &lt;custom title&gt;", where
    ''' the custom title appears only when exactly one control is selected in the current window.
    ''' For example, a window titled Main with one selected control titled Pump gives "Main:  Pump",
    ''' and two selected controls give "Main:  ". The method returns without touching the title when
    ''' there is no current window, when DisplayForms is Nothing or when the active index is
    ''' negative.
    ''' </summary>
    Sub SetFormTitleBasedOnSelectedControlSituation()
        Dim NewTitle, NewTitle1 As String

        NewTitle = ""
        If DisplayControl.DisplayWindowManager.CurrentWindow IsNot Nothing Then
            If AppState.DisplayState.DisplayForms(DisplayControl.DisplayWindowManager.CurrentWindow.windowindex).CountSelected() = 1 Then NewTitle = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle
        Else
            Exit Sub
        End If

        NewTitle1 = ""
        If AppState.DisplayState.DisplayForms IsNot Nothing Then
            If ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex() >= 0 Then
                ' The active index must be below ScreenContents.Length; otherwise NewTitle1 stays
                ' empty and the title is cleared.
                If AppState.DisplayState.ScreenContents.Length > ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex() Then
                    NewTitle1 = AppState.DisplayState.DisplayForms(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex()).Title & ":  " & NewTitle
                End If
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        ' The title is assigned only when it differs, so repeated status events do not keep
        ' resetting Text.
        If Me.Text <> NewTitle1 Then Me.Text = NewTitle1
    End Sub


    ''' <summary>
    ''' Disposes the current display window and _controlWindow when each exists; the
    ''' null-conditional calls skip whichever is Nothing. All state flags are then cleared through
    ''' ResetVariabili.
    ''' </summary>
    Public Sub Pialla()
        DisplayControl.DisplayWindowManager.CurrentWindow?.Dispose()
        _controlWindow?.Dispose()
        ResetVariabili()
    End Sub

    ''' <summary>
    ''' Returns the form to its idle state: it clears the busy, validating, grid-loaded, modified,
    ''' format-applied and dirty-cell flags and turns the apply button back on.
    ''' </summary>
    Public Sub ResetVariabili()
        IsBusy = False
        IsValidating = False
        _isGridLoaded = False
        _modified = False
        _formatApplied = False
        _isCellDirty = False
        apply_command.Enabled = True

    End Sub
    ''' <summary>
    ''' True only when the grid exists, the index falls inside Rows.Count and that row is visible.
    ''' Riga must not be negative, because a negative index passes the count test and is then used
    ''' to index Rows.
    ''' </summary>
    Function EnabledRow(ByVal Gridda As DBDataGridView, ByVal Riga As Integer) As Boolean
        If Gridda IsNot Nothing Then
            If Gridda.Rows.Count > Riga Then
                If Gridda.Rows(Riga).Visible = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets BitGrid and ScalingGrid rows according to cc.CustomFormat. "T" unlocks and bolds row 2
    ''' and checks the ScalingGrid row 10 type. "B1" and "B0" are handled the same way: they unlock
    ''' row 7 and clear the highlight on row 1. Any other format checks the limits in rows 3 and 5,
    ''' unlocks rows 4 and 6 and checks the row 10 type. In every branch white marks a value as
    ''' accepted and red as rejected.
    ''' </summary>
    Public Sub VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(cc As CtrlWinClass)

        Dim myferminvert As FontStyle
        Dim CorrectionValueCell As String
        Dim myfBOLD As Font

        ' Bold is a shared FontStyle member reached through an unassigned variable, so this is
        ' FontStyle.Bold; a single Font instance is created here and shared by every row styled
        ' below.
        myfBOLD = New Font(Control.DefaultFont.Name, FontModule.GetCustomFontSize(AppState.DisplayState.ScaleFactor), myferminvert.Bold)
        If cc.CustomFormat = "T" Then
            If EnabledRow(BitGrid, 2) Then
                BitGrid.Rows(2).HeaderCell.Style.Font = myfBOLD
                BitGrid.Rows(2).DefaultCellStyle.Font = myfBOLD
                BitGrid.Rows(2).DefaultCellStyle.BackColor = Color.White
                If BitGrid.Rows(2).ReadOnly = True Then
                    BitGrid.Rows(2).ReadOnly = False
                End If
            End If
            ' Format "T" accepts only the fifth combo item of ScalingGrid row 10; any other choice
            ' paints that cell and BitGrid row 1 red. The combo must hold at least five items.
            CorrectionValueCell = ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value
            If CorrectionValueCell = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(4)) Then
                ComboDifference(ScalingGrid, 10, 9)
                CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
            Else
                CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
            End If

        ElseIf cc.CustomFormat = "B1" Then
            CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
            If EnabledRow(BitGrid, 7) Then
                BitGrid.Rows(7).DefaultCellStyle.BackColor = Color.White
                If BitGrid.Rows(7).ReadOnly = True Then
                    BitGrid.Rows(7).ReadOnly = False
                End If
            End If
        ElseIf cc.CustomFormat = "B0" Then
            CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
            If EnabledRow(BitGrid, 7) Then
                BitGrid.Rows(7).DefaultCellStyle.BackColor = Color.White
                If BitGrid.Rows(7).ReadOnly = True Then
                    BitGrid.Rows(7).ReadOnly = False
                End If
            End If
        Else
            ' Stays 0 when the BitGrid row 1 value matches none of the first five items, so an
            ' unmatched value is treated like item 0.
            Dim goOnCOnversion As Byte

            CorrectionValueCell = BitGrid.Rows(1).Cells(_valueColumnIndex).Value
            If CorrectionValueCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString Then
                goOnCOnversion = 0
            ElseIf CorrectionValueCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1).ToString Then
                goOnCOnversion = 1
            ElseIf CorrectionValueCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(2).ToString Then
                goOnCOnversion = 2
            ElseIf CorrectionValueCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(3).ToString Then
                goOnCOnversion = 3
            ElseIf CorrectionValueCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(4).ToString Then
                goOnCOnversion = 4
            End If

            ' Rows 3 and 5 are handled only when both are visible, because they are compared with
            ' each other.
            If EnabledRow(BitGrid, 3) And EnabledRow(BitGrid, 5) Then
                BitGrid.Rows(3).HeaderCell.Style.Font = myfBOLD
                BitGrid.Rows(3).DefaultCellStyle.Font = myfBOLD
                If BitGrid.Rows(3).ReadOnly = True Then
                    BitGrid.Rows(3).ReadOnly = False
                End If
                BitGrid.Rows(5).HeaderCell.Style.Font = myfBOLD
                BitGrid.Rows(5).DefaultCellStyle.Font = myfBOLD
                If BitGrid.Rows(5).ReadOnly = True Then
                    BitGrid.Rows(5).ReadOnly = False
                End If
                ' Val reads the leading number of each cell, and empty or non-numeric text counts
                ' as 0. A lower row 3 value is always accepted, and otherwise the pair is accepted
                ' only when goOnCOnversion is 0. For example, 10 against 4 with item 2 selected in
                ' row 1 turns both rows red, and with item 0 selected both stay white.
                If Val(BitGrid.Rows(3).Cells(_valueColumnIndex).Value) < Val(BitGrid.Rows(5).Cells(_valueColumnIndex).Value) Then
                    BitGrid.Rows(3).DefaultCellStyle.BackColor = Color.White
                    BitGrid.Rows(5).DefaultCellStyle.BackColor = Color.White
                Else
                    If goOnCOnversion = 0 Then
                        BitGrid.Rows(3).DefaultCellStyle.BackColor = Color.White
                        BitGrid.Rows(5).DefaultCellStyle.BackColor = Color.White
                    Else
                        BitGrid.Rows(3).DefaultCellStyle.BackColor = Color.Red
                        BitGrid.Rows(5).DefaultCellStyle.BackColor = Color.Red
                    End If
                End If
            End If
            If EnabledRow(BitGrid, 6) Then
                BitGrid.Rows(6).DefaultCellStyle.BackColor = Color.White
                If BitGrid.Rows(6).ReadOnly = True Then
                    BitGrid.Rows(6).ReadOnly = False
                End If
            End If
            If EnabledRow(BitGrid, 4) Then
                BitGrid.Rows(4).DefaultCellStyle.BackColor = Color.White
                If BitGrid.Rows(4).ReadOnly = True Then
                    BitGrid.Rows(4).ReadOnly = False
                End If
            End If
            ' Outside "T", the ScalingGrid row 10 type is accepted when it is the first or second
            ' combo item; then ComboDifference is run on rows 10 and 9. Any other choice paints
            ' the cell red, and BitGrid row 1 as well when that row is visible.
            If EnabledRow(ScalingGrid, 10) Then
                CorrectionValueCell = ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value
                If CorrectionValueCell = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)) Then
                    ComboDifference(ScalingGrid, 10, 9)
                    If EnabledRow(BitGrid, 1) Then CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                ElseIf CorrectionValueCell = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)) Then
                    ComboDifference(ScalingGrid, 10, 9)
                    If EnabledRow(BitGrid, 1) Then CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                Else
                    CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                    If EnabledRow(BitGrid, 1) Then CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the calibration data for controLocale. It fetches the plain control under the key
    ''' in the active calibration window, reloads the controls of controLocale's own window and
    ''' marks the linked table as not loaded. It then redraws the calibration window and writes the
    ''' stored correction type and descriptor name back into CalibrationGrid.
    ''' </summary>
    Sub RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(ByVal testmode As Boolean, ByRef controLocale As CtrlWinClass)
        Dim RetCode As Boolean
        Dim mcontrol As Controllo_tipo_potenziometro
        Dim mycc As Integer
        mycc = ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex()
        mcontrol = AppState.DisplayState.DisplayForms(mycc).GetPlainControl(controLocale.MyKeyInCollection, RetCode)

        AppState.DisplayState.DisplayForms(controLocale.windowindex).ReloadControls()
        ' The flag is cleared on the object fetched before the reload, so the next use of that
        ' control sees its linked table as not yet loaded.
        mcontrol.TabellaCollegatacaricataCorrettamente = False

        Access.PotentiometerCalibrationModule.RefreshCalibrationWindow(testmode, controLocale, 1100, True, False)

        If EnabledRow(CalibrationGrid, 13) Then
            ' A negative stored correction type falls back to the first combo item. A non-negative
            ' one is used directly as the item index, so it must be below the combo's item count.
            If controLocale.CorrectionTypeDaDDBReadOnly < 0 Then
                CalibrationGrid.Rows(13).Cells(_valueColumnIndex).Value = CType(CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString
            Else
                CalibrationGrid.Rows(13).Cells(_valueColumnIndex).Value = CType(CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(controLocale.CorrectionTypeDaDDBReadOnly).ToString
            End If
            CalibrationGrid.Rows(13).Visible = True
        End If
        If EnabledRow(CalibrationGrid, 12) Then
            CalibrationGrid.Rows(12).Cells(_valueColumnIndex).Value = controLocale.StoreDescriptorName
        End If

    End Sub

    ''' <summary>
    ''' Maps the conversion type chosen in ScalingGrid row 10 to a code: item n for n from 0 to 5
    ''' gives n times &amp;H100. For example, item 3 returns &amp;H300 (768), and a value matching
    ''' no item returns 0. Rows 2, 4, 6 and 8 are always left editable. For control type 11, items 2
    ''' to 5 also lock row 12 and grey it with the system Control colour, while other control types
    ''' run ValueDifference on each edited row against the row above it.
    ''' </summary>
    Public Function GetConversionTypeAndSetFormatProperties(ByVal tipocontrollo As Integer) As Integer
        Dim ctv As Integer, CTFTYPEVal As String

        ' WaitPlease is held True while the grid is restyled and cleared just before the code is
        ' returned.
        WaitPlease = True


        CTFTYPEVal = ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value
        If CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H0)) Then

            ctv = &H0
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(12).ReadOnly = False
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        ElseIf CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H1)) Then
            ctv = &H100
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(12).ReadOnly = False
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        ElseIf CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H4)) Then
            ctv = &H400
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).ReadOnly = True
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = System.Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ScalingGrid.Rows(&HC).ReadOnly = False
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        ElseIf CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H5)) Then
            ctv = &H500
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).ReadOnly = True
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = System.Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ScalingGrid.Rows(&HC).ReadOnly = False
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        ElseIf CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H2)) Then
            ctv = &H200
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).ReadOnly = True
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = System.Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ScalingGrid.Rows(&HC).ReadOnly = False
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        ElseIf CTFTYPEVal = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(&H3)) Then
            ctv = &H300
            If tipocontrollo = 11 Then
                ScalingGrid.Rows(&HC).ReadOnly = True
                ScalingGrid.Rows(&HC).Cells(_valueColumnIndex).Style.BackColor = System.Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
                ScalingGrid.Rows(&H2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H6).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                ScalingGrid.Rows(&H8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            Else
                ScalingGrid.Rows(&HC).ReadOnly = False
                ValueDifference(ScalingGrid, &HC, 11)
                ValueDifference(ScalingGrid, &H2, 1)
                ValueDifference(ScalingGrid, &H6, 5)
                ValueDifference(ScalingGrid, &H4, 3)
                ValueDifference(ScalingGrid, &H8, 7)
            End If
            ScalingGrid.Rows(2).ReadOnly = False
            ScalingGrid.Rows(6).ReadOnly = False
            ScalingGrid.Rows(4).ReadOnly = False
            ScalingGrid.Rows(8).ReadOnly = False
        End If
        WaitPlease = False
        Return ctv
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list of whole numbers from 0 to 31, and an empty string counts as
    ''' valid. For example, "0,5,31" passes, while "32", "3.5" and "1,,2" fail; the empty entry in
    ''' the last one is not numeric.
    ''' </summary>
    Public Function BitSequenceOk(ByVal BitSequence As String) As Boolean
        If BitSequence = "" Then Return True
        Dim mys() As String = Split(BitSequence, ",")
        If mys.Length = 0 Then
            Return False
        End If
        For i As Integer = 0 To mys.Length - 1
            If Not IsNumeric(mys(i)) Then
                Return False
            End If
            ' The Integer is compared with the original text, which is converted to a number for
            ' the comparison. A fractional entry such as "3.5" rounds to 4 under CInt, no longer
            ' equals 3.5 and is rejected.
            If CInt(mys(i)) <> mys(i) Then
                Return False
            End If
            If CInt(mys(i)) < 0 Or CInt(mys(i)) > 31 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Hides the display only while the form is suspended and it is also resizing, laid out right
    ''' to left, or without any active tab. The title is refreshed in every case.
    ''' </summary>
    Private Sub HandleStatusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If AppState.DisplayState.IsFormSuspended = True And (AppState.DisplayState.IsResizing = True Or AppState.DisplayState.IsRightToLeft = True Or CalibrationOptions.ActiveTabTracker.GetCount() = 0) Then
            DisplayControl.DisplayWindowManager.HideDisplay(True)
        End If
        SetFormTitleBasedOnSelectedControlSituation()
    End Sub
    ''' <summary>
    ''' Starting PropTimer resumes its Tick events; DisabilitaTimer below stops them again.
    ''' </summary>
    Sub AbilitaTimer()
        PropTimer.Enabled = True
    End Sub

    Sub DisabilitaTimer()
        PropTimer.Enabled = False
    End Sub

End Class
End Namespace
