' Validates edits made in the command section of the properties form, applies them to the current
' display window, and dispatches button clicks from the form's property grids. Each Verifica_
' method reads one CommandGrid row and stops when the row is disabled or its
' DisplayWindowManager.ZoneFlags entry is set. Otherwise it maps or clamps the cell value, writes
' it to DisplayWindowManager.CurrentWindow only when it differs, and raises _modified.
' UpdateRowVisibility shows or hides CommandGrid and ScalingGrid rows based on the current
' window's BitSequence, tipo and CommandEnabled. AzioneSuPulsanteGriglia_Comando is guarded by
' IsBusy and opens font, color, descriptor or hue dialogs, pushing accepted changes through
' Aggiorna_ControdaModificare_Da_Interfaccia_Properties.
#Region "Imports"

Imports System.IO
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.Editors
Imports VallaLin
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.ECTDBDataGridView
Imports ECTDbClassLibrary.EcTDevice
Imports ECTDbClassLibrary.ECTVariable
Imports ECTDbClassLibrary.EcTDevices_Pot_Meter
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports LorneDor
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports RDMInterface
Imports Remotable32AgentInterface
Imports Remotable32AgentStartStop
Imports RemoteDeviceManagementStartStop
Imports DisplayControl
Imports ControlConfiguration
Imports App.Devices
Imports AppState

#End Region

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits MetroForm



#Region "Private Variables"

#End Region


#Region "Public Form Sub"
    ''' <summary>
    ''' Maps the image-type combo in row 3 to a number by comparing the cell text with the combo's
    ''' items. Item 0 gives 0 and item 1 gives 1. Text that matches neither leaves Imtype at its
    ''' default of 0. A real change also marks the command size as undefined, sets
    ''' LastAssignedSwitchStatus to 255 and raises _modified.
    ''' </summary>
    Public Sub Verifica_CommandImage_type()
        'Leggo che immagine è stata selezionata
        If Not EnabledRow(CommandGrid, 3) Then Exit Sub
        Dim Imtype As Byte

        'Leggo che immagine è stata selezionata
        If Not DisplayWindowManager.ZoneFlags(3) Then
            Dim tipogrid As String = CommandGrid.Rows(3).Cells(_valueColumnIndex).Value
            If tipogrid = DirectCast(CommandGrid.Rows(3).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString Then
                Imtype = 0
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(3).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1).ToString Then
                Imtype = 1
            End If

            ' Returning on an unchanged type keeps _modified false. It also leaves the size flag
            ' and the switch status untouched for a no-op edit.
            If DisplayWindowManager.CurrentWindow.CommandImage_Type = Imtype Then Exit Sub

            DisplayWindowManager.CurrentWindow.CommandImage_Type = Imtype


            'Setto che la size non è stata impostata
            DisplayWindowManager.CurrentWindow.CommandSizeIsDefined = False

            DisplayWindowManager.CurrentWindow.LastAssignedSwitchStatus = 255
            _modified = True

        End If


    End Sub

    ''' <summary>
    ''' Reads the command size from row 5 and clamps it to 15..300. The clamped value is written
    ''' back to the cell as text, so the grid always shows what was stored. For example, 400 becomes
    ''' 300 and 7 becomes 15.
    ''' </summary>
    Public Sub Verifica_CommandSize()

        If Not EnabledRow(CommandGrid, 5) Then Exit Sub
        If CommandGrid Is Nothing Then Exit Sub
        If CommandGrid.Rows(5) Is Nothing Then Exit Sub

        If DisplayWindowManager.ZoneFlags(5) Then Exit Sub

        Dim newValue As Integer
        Try
            ' The implicit conversion from the cell's Object to Integer throws for non-numeric
            ' text. In that case the catch logs the message and substitutes 50, which is also
            ' written back to the cell.
            newValue = CommandGrid.Rows(5).Cells(_valueColumnIndex).Value
        Catch ex As Exception
            Call SuperDebugPrint(ex.Message)
            newValue = 50
            CommandGrid.Rows(5).Cells(_valueColumnIndex).Value = newValue.ToString
        End Try
        ' The lower and upper bounds are checked separately. Each one rewrites the cell only when
        ' it actually changes the value.
        If newValue < 15 Then

            newValue = 15

            CommandGrid.Rows(5).Cells(_valueColumnIndex).Value = newValue.ToString

        End If

        If newValue > 300 Then

            newValue = 300

            CommandGrid.Rows(5).Cells(_valueColumnIndex).Value = newValue.ToString

        End If


        ' Only a value that differs from the window's stored size reaches the window and sets
        ' _modified.
        If DisplayWindowManager.CurrentWindow.CommandSize = newValue Then Exit Sub


        DisplayWindowManager.CurrentWindow.CommandSize = newValue

        _modified = True


    End Sub


    ''' <summary>
    ''' Reads the command hue from row 6 and clamps it to 0..360. Text that cannot be converted
    ''' falls back to 0, which is written back to the cell. Unlike the size check, the cell
    ''' background is recolored on every call past the guards, even when the hue did not change.
    ''' </summary>
    Public Sub Verifica_CommandHue()

        If Not EnabledRow(CommandGrid, 6) Then Exit Sub

        If CommandGrid Is Nothing Then Exit Sub
        If CommandGrid.Rows(6) Is Nothing Then Exit Sub

        If DisplayWindowManager.ZoneFlags(6) Then Exit Sub

        Dim newValue As Integer
        Try

            newValue = CommandGrid.Rows(6).Cells(_valueColumnIndex).Value

        Catch ex As Exception
            Call SuperDebugPrint(ex.Message)
            newValue = 0
            CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = newValue.ToString
        End Try


        If newValue < 0 Then

            newValue = 0

            CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = newValue.ToString
        End If

        If newValue > 360 Then

            newValue = 360

            CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = newValue.ToString

        End If


        ' The window's hue and _modified change only when the grid value differs from what is
        ' stored.
        If DisplayWindowManager.CurrentWindow.CommandHue <> newValue Then

            DisplayWindowManager.CurrentWindow.CommandHue = newValue

            _modified = True
        End If
        'Cambio colore alla cella di colore
        Using flat As Bitmap = My.Resources.pressedQFlat
            Dim averageColor As Color = GetAverageColor(flat, flat.Width * 0.25, flat.Width * 0.5, flat.Height * 0.25, flat.Height * 0.5)
            ' The pressedQFlat resource is hue-shifted by the window's stored hue. The average
            ' color of a region defined by a quarter and a half of the bitmap's width and height
            ' becomes the cell's background, so the cell previews the chosen hue. For a 100x100
            ' bitmap the arguments are 25, 50, 25, 50. Both bitmaps are disposed by the Using
            ' blocks.
            Using bmp As Bitmap = ChangeHue(DisplayWindowManager.CurrentWindow.CommandHue, flat)
                CommandGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = GetAverageColor(bmp, bmp.Width * 0.25, bmp.Width * 0.5, bmp.Height * 0.25, bmp.Height * 0.5)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Maps the shortcut combo in row 4 to an index from 0 to 9. The index is the position of the
    ''' first item whose text equals the cell value. Text matching none of the ten items leaves
    ''' ShortCut at 0. The window is updated and _modified raised only when the index changes.
    ''' </summary>
    Public Sub Verifica_CommandShortCut()

        If Not EnabledRow(CommandGrid, 4) Then Exit Sub

        If Not DisplayWindowManager.ZoneFlags(4) Then
            Dim ShortCut As Byte
            Dim tipogrid As String = CommandGrid.Rows(4).Cells(_valueColumnIndex).Value
            If tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString Then
                ShortCut = 0
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1).ToString Then
                ShortCut = 1
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(2).ToString Then
                ShortCut = 2
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(3).ToString Then
                ShortCut = 3
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(4).ToString Then
                ShortCut = 4
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(5).ToString Then
                ShortCut = 5
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(6).ToString Then
                ShortCut = 6
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(7).ToString Then
                ShortCut = 7
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(8).ToString Then
                ShortCut = 8
            ElseIf tipogrid = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(9).ToString Then
                ShortCut = 9
            End If

            If DisplayWindowManager.CurrentWindow.CommandShortCutIndex = ShortCut Then Exit Sub


            DisplayWindowManager.CurrentWindow.CommandShortCutIndex = ShortCut

            _modified = True
        End If

    End Sub

#End Region

#Region "Private Form Sub"

    ''' <summary>
    ''' Recomputes which command and scaling rows are shown for the current window. Both grids may
    ''' be Nothing, and each is checked before use.
    ''' </summary>
    Private Sub UpdateRowVisibility()

        If CommandGrid Is Nothing Then Exit Sub

        ' bitSequenceDefined is True exactly when BitSequence is the empty string, so CommandGrid
        ' rows 1 and 2 are shown only in that case.
        Dim bitSequenceDefined As Boolean = DisplayWindowManager.CurrentWindow.BitSequence = ""

        ' A failure while setting row visibility is only logged through SuperDebugPrint. The
        ' method then continues with ScalingGrid.
        Try
            CommandGrid.Rows(1).Visible = bitSequenceDefined
            CommandGrid.Rows(2).Visible = bitSequenceDefined

        Catch ex As Exception
            Call SuperDebugPrint(ex.Message)
        End Try

        ' True when the window is not CTRL_TIPO_MEM and either BitSequence is empty or
        ' CommandEnabled is False. A CTRL_TIPO_MEM window therefore always gets False. Any other
        ' type with CommandEnabled False gets True whatever its BitSequence.
        Dim VisibilityDefaultWhenBitSequenceUndefined As Boolean = (DisplayWindowManager.CurrentWindow.tipo <> CtrlTypeEnum.CTRL_TIPO_MEM) And (DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayWindowManager.CurrentWindow.CommandEnabled)

        ' Uses the same test without the type check, so a CTRL_TIPO_MEM window can still show this
        ' second group of rows.
        Dim VisibilityAlignSBDbWhenBitsequenceUndefined As Boolean = DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayWindowManager.CurrentWindow.CommandEnabled

        ' When ScalingGrid is Nothing the method returns here, after CommandGrid has already been
        ' updated.
        If ScalingGrid Is Nothing Then Exit Sub
        ' Rows 1, 3, 5, 7, 9 and 11 are rewritten only when row 1's current visibility differs
        ' from the computed value, so row 1 stands in for the whole group. Row 11 is also hidden
        ' for CTRL_TIPO_LED windows.
        If ScalingGrid.Rows(1).Visible <> VisibilityDefaultWhenBitSequenceUndefined Then

            Try

                ScalingGrid.Rows(1).Visible = VisibilityDefaultWhenBitSequenceUndefined

                ScalingGrid.Rows(5).Visible = VisibilityDefaultWhenBitSequenceUndefined

                ScalingGrid.Rows(3).Visible = VisibilityDefaultWhenBitSequenceUndefined
                ScalingGrid.Rows(7).Visible = VisibilityDefaultWhenBitSequenceUndefined
                ScalingGrid.Rows(11).Visible = VisibilityDefaultWhenBitSequenceUndefined And DisplayWindowManager.CurrentWindow.tipo <> CtrlTypeEnum.CTRL_TIPO_LED
                ScalingGrid.Rows(9).Visible = VisibilityDefaultWhenBitSequenceUndefined
            Catch ex As Exception
                Call SuperDebugPrint(ex.Message)
            End Try

        End If

        ' In the same way, row 2 decides whether rows 2, 4, 6, 8, 10 and 12 are rewritten. Row 12
        ' is also hidden for CTRL_TIPO_LED windows.
        If ScalingGrid.Rows(2).Visible <> VisibilityAlignSBDbWhenBitsequenceUndefined Then
            Try

                ScalingGrid.Rows(2).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined

                ScalingGrid.Rows(6).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined

                ScalingGrid.Rows(4).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined
                ScalingGrid.Rows(8).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined

                ScalingGrid.Rows(12).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined And DisplayWindowManager.CurrentWindow.tipo <> CtrlTypeEnum.CTRL_TIPO_LED

                ScalingGrid.Rows(10).Visible = VisibilityAlignSBDbWhenBitsequenceUndefined
            Catch ex As Exception
                Call SuperDebugPrint(ex.Message)
            End Try


        End If


    End Sub

    ''' <summary>
    ''' Responds to a font change by recalculating the column layout through RisistemaColonne.
    ''' </summary>
    Private Sub FontGrigliaCambiato(sender As Object, e As EventArgs)
        RisistemaColonne()
    End Sub

    ''' <summary>
    ''' Handles clicks in the button column only, choosing the action by the grid's Name and then by
    ''' row. IsBusy is set for the whole dispatch and cleared at the end, so a second click during a
    ''' modal dialog is ignored.
    ''' </summary>
    Public Sub AzioneSuPulsanteGriglia_Comando(grid As DBDataGridView, Riga As Integer, Colonna As Integer)

        Dim isROMOperation As Boolean

        If IsBusy Then Exit Sub



        IsBusy = True

        Select Case Colonna


            Case ButtonColumnIndex

                Select Case grid.Name

                    Case "MainSettingsGrid"
                        Select Case Riga

                            'PROPERTIES
                            Case 0, 1, 3
                                ' Rows 0, 1 and 3 of MainSettingsGrid are passed to
                                ' ApplyWindowProperties with their row number.
                                ApplyWindowProperties(Riga)

                        End Select

                    ' Clicks on LookGrid read and write the ColorGrid cells that have the same row
                    ' index.
                    Case "LookGrid"

                        Select Case Riga

                            'LEGEND
                            Case 1


                                ' The current font is kept in the cell's Tag, while Value holds
                                ' its text form from StringaFonte. Both are updated when the
                                ' dialog returns OK.
                                GetMyFontDialog().Font = ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag
                                GetMyFontDialog().FontMustExist = True

                                ' Runningonmainthread is saved, forced to True while the modal
                                ' dialog is open and restored afterwards whatever the result.
                                ' Every dialog branch below follows the same pattern.
                                Dim old1 As Boolean = MdiController.Runningonmainthread
                                MdiController.Runningonmainthread = True
                                If GetMyFontDialog().ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                                    ' The ColumnFlags index always equals the row index, so each
                                    ' of rows 1, 3, 5, 7 and 9 clears only its own flag before the
                                    ' window is refreshed from the interface.
                                    DisplayWindowManager.ColumnFlags(1) = False

                                    ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = GetMyFontDialog().Font

                                    ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = StringaFonte(GetMyFontDialog().Font)

                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                                End If
                                MdiController.Runningonmainthread = old1

                            Case 3

                                ' Color rows 3, 5, 7 and 9 open the color dialog only when the
                                ' current window is not AlignToDB; otherwise the click has no
                                ' effect. The chosen color is stored in the cell's BackColor, not
                                ' in its Value.
                                If Not DisplayWindowManager.CurrentWindow.AlignToDB Then
                                    GetMyColorDialog().Color = ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor
                                    GetMyColorDialog().SolidColorOnly = True
                                    Dim old1 As Boolean = MdiController.Runningonmainthread
                                    MdiController.Runningonmainthread = True

                                    If GetMyColorDialog().ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                                        DisplayWindowManager.ColumnFlags(3) = False

                                        ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetMyColorDialog().Color

                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                                    End If
                                    MdiController.Runningonmainthread = old1
                                End If

                            Case 5

                                If Not DisplayWindowManager.CurrentWindow.AlignToDB Then
                                    GetMyColorDialog().Color = ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor
                                    GetMyColorDialog().SolidColorOnly = True
                                    Dim old1 As Boolean = MdiController.Runningonmainthread
                                    MdiController.Runningonmainthread = True
                                    If GetMyColorDialog().ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                                        DisplayWindowManager.ColumnFlags(5) = False

                                        ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetMyColorDialog().Color

                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                                    End If
                                    MdiController.Runningonmainthread = old1
                                End If

                            Case 7

                                If Not DisplayWindowManager.CurrentWindow.AlignToDB Then
                                    GetMyColorDialog().Color = ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor
                                    GetMyColorDialog().SolidColorOnly = True
                                    Dim old1 As Boolean = MdiController.Runningonmainthread
                                    MdiController.Runningonmainthread = True

                                    If GetMyColorDialog().ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                                        DisplayWindowManager.ColumnFlags(7) = False

                                        ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetMyColorDialog().Color

                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                                    End If
                                    MdiController.Runningonmainthread = old1
                                End If

                            Case 9

                                If Not DisplayWindowManager.CurrentWindow.AlignToDB Then
                                    GetMyColorDialog().Color = ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor
                                    GetMyColorDialog().SolidColorOnly = True
                                    Dim old1 As Boolean = MdiController.Runningonmainthread
                                    MdiController.Runningonmainthread = True

                                    If GetMyColorDialog().ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                                        DisplayWindowManager.ColumnFlags(9) = False

                                        ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetMyColorDialog().Color

                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                                    End If
                                    MdiController.Runningonmainthread = old1
                                End If

                        End Select

                    Case "PotGrid"
                        Select Case Riga


                            'Open Sample DB
                            Case 12

                                ' The descriptor dialog opens only if a file exists at the
                                ' DbMisCompleto path after CleanMultiDeviceSuffix is applied to
                                ' it.
                                If File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayWindowManager.CurrentWindow.DbMisCompleto_get())) Then

                                    ' The caption suffix combines the database file name without
                                    ' extension and the factory name. For example, "Main.mdb" and
                                    ' "F1" give " (Main, F1)".
                                    Dim CHName As String = " (" + Path.GetFileNameWithoutExtension(DisplayState.FormStates(CalibrationWindowLoader.GetActiveWindowIndex()).DatabaseName) + ", " + DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName + ")"

                                    Dim FrmSceltaDescrittore As FrmDescriptorType

                                    FrmSceltaDescrittore = New FrmDescriptorType(CHName, 1)

                                    Dim NomeFileDb As String = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(DisplayWindowManager.CurrentWindow.DbMisCompleto_get())

                                    FrmSceltaDescrittore.DeviceName = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get())
                                    FrmSceltaDescrittore.DeviceGroup.Text = NomeFileDb
                                    ' A new DataSet is given to the dialog form.
                                    ' MyRead_DEVICE_MACRO fills it, and it is disposed together
                                    ' with the form after the dialog closes.
                                    FrmSceltaDescrittore.MyDb = New DataSet
                                    FrmSceltaDescrittore.Categoria = 1

                                    Dim old1 As Boolean = MdiController.Runningonmainthread
                                    MdiController.Runningonmainthread = True
                                    Dim ContenutodelDB As Boolean = False
                                    Dim SitratteraDiColonnadelDBCurrent As Boolean = False
                                    Dim ColonnaDBorigineAbilitata As String = ""
                                    Dim MultiSelectAbilitated As Boolean = False
                                    Dim Datatype_Restriction As Boolean = False

                                    ' The dialog is shown only when the read returns True. The
                                    ' ByRef flags start as False or empty, and isROMOperation
                                    ' still holds its default of False.
                                    If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, FrmSceltaDescrittore.MyDb _
                                                                                                     , ECTDeviceFunctions.CleanMultiDeviceSuffix(DisplayWindowManager.CurrentWindow.DbMisCompleto_get()), isROMOperation, ContenutodelDB, SitratteraDiColonnadelDBCurrent, ColonnaDBorigineAbilitata, False, MultiSelectAbilitated, Datatype_Restriction, False, True) Then

                                        Dim RispostaFrmSceltaDescrittore As DialogResult = FrmSceltaDescrittore.ShowDialog(Me)
                                        If RispostaFrmSceltaDescrittore = System.Windows.Forms.DialogResult.OK Then

                                            ' On OK the chosen DescriptorName is written to
                                            ' CalibrationGrid row 12. The window is then refreshed
                                            ' from the interface, and the correction settings are
                                            ' reloaded with True.
                                            CalibrationGrid.Rows(12).Cells(_valueColumnIndex).Value = FrmSceltaDescrittore.DescriptorName
                                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())
                                            RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(True, DisplayWindowManager.CurrentWindow)

                                        End If
                                    End If


                                    ' Disposal runs whether or not the read succeeded or the
                                    ' dialog was accepted, and Runningonmainthread is restored
                                    ' afterwards.
                                    FrmSceltaDescrittore.MyDb.Dispose()

                                    FrmSceltaDescrittore.Dispose()
                                    MdiController.Runningonmainthread = old1
                                End If


                            ' PotGrid row 1 opens no dialog. It clears TabFlags(1) and immediately
                            ' refreshes the window from the interface.
                            Case 1
                                DisplayWindowManager.TabFlags(1) = False

                                Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())

                        End Select

                    ' Clicks on LedGrid fall through without any action.
                    Case "LedGrid"

                    Case "CommandGrid"

                        Select Case Riga

                            Case 6

                                Dim old1 As Boolean = MdiController.Runningonmainthread
                                MdiController.Runningonmainthread = True
                                ' The hue picker starts from the pressedQ resource and the
                                ' window's current hue, and it is shown without an owner.
                                Dim FrmSceltaColore As New GetColorHue(My.Resources.pressedQ, DisplayWindowManager.CurrentWindow.CommandHue)

                                Dim RispostaFrmSceltaDescrittore As DialogResult = FrmSceltaColore.ShowDialog

                                ' On OK the new hue is written to the window first and then copied
                                ' into row 6. The window is then refreshed, and the form is
                                ' disposed in either case.
                                If RispostaFrmSceltaDescrittore = System.Windows.Forms.DialogResult.OK Then
                                    'Ho cambiato l'hue
                                    'Aggiorno Command Grid
                                    DisplayWindowManager.CurrentWindow.CommandHue = FrmSceltaColore.Hue
                                    CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CommandHue
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationWindowLoader.GetActiveWindowIndex())
                                End If
                                FrmSceltaColore.Dispose()
                                MdiController.Runningonmainthread = old1

                        End Select

                    Case "CustomSliderSettingsGrid"
                        'I do not have to do anything here 
                End Select

        End Select

        ' Clearing IsBusy here re-enables click handling once every branch has finished.
        IsBusy = False
    End Sub


#End Region

End Class
End Namespace
