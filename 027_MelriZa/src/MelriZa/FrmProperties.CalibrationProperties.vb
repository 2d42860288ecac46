' Fills and shows or hides rows of the form's property grids (ScalingGrid, GeneralGrid, ColorGrid)
' from a display window's settings. The scaling and calibration routines read the shared
' DisplayControl.DisplayWindowManager.CurrentWindow, while the general routine works on the window
' passed in. Row visibility follows the window's bit sequence, command flag and device type, and
' ColumnFlags entries 11 and 13 decide whether the position combo rows are filled. Each routine
' resizes its grids after changing visibility, and the general routine calls two further
' visibility adjusters last.
Imports ECTDbClassLibrary
Imports VallaLin
Imports ECTSCLibrary
Imports MelriZa.MotoreCalcoloECTLib
Imports GallaNor
Imports System.IO
Imports System.Drawing.Drawing2D
Imports ValsaLix
Imports IxneLor

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Rows come in pairs: rows 1, 3, 5 and 7 (and later 9 and 11) use a stricter test than rows 2,
    ''' 4, 6, 8, 10 and 12. For example, with an empty BitSequence and tipo =
    ''' numerico_ComandatoNoFeedBack, the odd rows are hidden and the even rows are shown. With a
    ''' non-empty BitSequence and CommandEnabled True, every listed row is hidden.
    ''' </summary>
    Public Sub VisibilityParametriScalaturaInFunzioneDellaBitSequence()
        ' Leaves early when the grid has not been created, so the row indexing below never runs on
        ' Nothing.
        If ScalingGrid Is Nothing Then Exit Sub
        Try
            ' In VB, Or and And do not short-circuit, so every operand is evaluated, and any
            ' failing property access raises inside the Try.
            ScalingGrid.Rows(1).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack))
            ScalingGrid.Rows(2).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
            ScalingGrid.Rows(5).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack))
            ScalingGrid.Rows(6).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
            ScalingGrid.Rows(3).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack))
            ScalingGrid.Rows(4).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
            ScalingGrid.Rows(7).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack))
            ScalingGrid.Rows(8).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled

        Catch ex As Exception
            ' An exception stops only the rest of this first block. The second Try still runs, so
            ' rows 9 to 12 are updated anyway.
            SuperDebugPrint(ex.Message)
        End Try
        Try

            ' Rows 9 and 11 are also hidden for Gauge windows, on top of the rule used for the odd
            ' rows above.
            ScalingGrid.Rows(11).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.Gauge))
            ScalingGrid.Rows(12).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
            ScalingGrid.Rows(9).Visible = ((DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.numerico_ComandatoNoFeedBack) And (DisplayControl.DisplayWindowManager.CurrentWindow.tipo <> DeviceType.Gauge))
            ScalingGrid.Rows(10).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "" Or Not DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try


    End Sub
    Public Sub Proprieta_CTRL_TIPO_CALIBRAZIONE()

        ' Row 0 shows the base database path reduced to a file name without extension.
        GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = System.IO.Path.GetFileNameWithoutExtension(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBase_get())
        GeneralGrid.Rows(0).Visible = True
        Dim PostFixDebug As String = ""
        ' When the variable entry on the first server node is not ElfOriented, the static table
        ' index is appended in brackets, e.g. index 42 gives " [42]". Str puts a leading space
        ' before positive numbers and Trim removes it. This code has no Try, so any failure here
        ' propagates to the caller.
        If Not App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then PostFixDebug = " [" & Trim(Str(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName & PostFixDebug
        ' The Tag keeps the bare FactoryName, so code reading the Tag never sees the bracketed
        ' index suffix.
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
        GeneralGrid.Rows(1).Visible = True

        ' Rows 7 to 10 of GeneralGrid are hidden for calibration windows.
        GeneralGrid.Rows(9).Visible = False
        GeneralGrid.Rows(10).Visible = False
        GeneralGrid.Rows(7).Visible = False
        GeneralGrid.Rows(8).Visible = False
        ' Resizing comes after the visibility changes, so only the rows now shown affect the
        ' header and column widths.
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub
    ''' <summary>
    ''' Locale is the window whose values are displayed. When Needlook is False, ColorGrid is left
    ''' untouched and only GeneralGrid is updated.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_DTBGENERAL(ByVal Locale As CtrlWinClass, ByVal Needlook As Boolean)
        Try
            GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = Path.GetFileNameWithoutExtension(Locale.DbMisBase_get())
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ' Every GeneralGrid row except row 0 is hidden, whatever any earlier routine made visible.
        For i As Integer = 0 To GeneralGrid.Rows.Count - 1
            If i = 0 Then
                GeneralGrid.Rows(i).Visible = True
            Else
                GeneralGrid.Rows(i).Visible = False
            End If
        Next i

        If Needlook Then
            Try
                ' Each ColorGrid fill has its own Try, so a failure leaves that cell with its
                ' previous content while the row is still made visible.
                ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = StringaFonte(Locale.ControlFont)
                ' Value holds the text form of the font from StringaFonte, and Tag holds the font
                ' object itself.
                ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = Locale.ControlFont
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ColorGrid.Rows(1).Visible = True
            Try
                ' Colors appear as the cell's background, converted from the window's integer
                ' color value. Rows 3, 5, 7 and 9 follow the same pattern.
                ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(Locale.CustomValueForecolor)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ColorGrid.Rows(3).Visible = True
            Try
                ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(Locale.CustomValueBackcolor)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ColorGrid.Rows(5).Visible = True
            Try
                ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(Locale.CustomTitleForeColor)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ColorGrid.Rows(7).Visible = True
            Try
                ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(Locale.CustomTitleBackColor)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ColorGrid.Rows(9).Visible = True

            ' Only the two commanded device types get the title and auxiliary text position rows
            ' (11 and 13). Any other type sets ColumnFlags 11 and 13 to True, and while those
            ' flags stay True the rows are not filled by this method for any window.
            Select Case Locale.tipo

                Case DeviceType.stringa_ComandataAeFeedBack, DeviceType.numerico_ComandatoNoFeedBack
                    If Not DisplayControl.DisplayWindowManager.ColumnFlags(11) Then
                        ColorGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
                        Try
                            ' CustomTitlePosition is used as an index into the combo's Items. An
                            ' out-of-range index is caught and logged, and the row is still shown.
                            ColorGrid.Rows(11).Cells(_valueColumnIndex).Value = CType(ColorGrid.Rows(11).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(Locale.CustomTitlePosition).ToString
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                        ColorGrid.Rows(11).Visible = True
                    End If
                    If Not DisplayControl.DisplayWindowManager.ColumnFlags(13) Then
                        ColorGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = False
                        Try
                            ' The auxiliary text position works the same way as the title
                            ' position, using the combo in row 13.
                            ColorGrid.Rows(13).Cells(_valueColumnIndex).Value = CType(ColorGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(Locale.CustomAuxiliaryTextPosition).ToString
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                        ColorGrid.Rows(13).Visible = True

                    End If
                Case Else
                    DisplayControl.DisplayWindowManager.ColumnFlags(11) = True
                    DisplayControl.DisplayWindowManager.ColumnFlags(13) = True
            End Select
            ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        End If
        ' GeneralGrid is resized whether or not Needlook was set.
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        ' The two adjusters run after all rows above have been set, so the visibility they apply
        ' is the last one made in this method.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
    End Sub
End Class
End Namespace
