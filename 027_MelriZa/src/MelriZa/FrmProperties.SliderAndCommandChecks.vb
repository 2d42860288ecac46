' Copies values edited in the gauge, scaling, slider and command property grids into
' DisplayWindowManager.CurrentWindow, setting _modified only when a stored value actually changes.
' Every handler reads the cell at _valueColumnIndex on a fixed row index, and most skip their row
' unless EnabledRow allows it and the matching PanelFlags, RowFlags, ItemFlags or ZoneFlags entry
' is False. Numeric inputs are parsed, given a fallback on a parse exception and clamped, and any
' corrected number is written back into the cell so the grid shows what was stored. A change to
' the format or unit text also zeroes the three LarghezzaTesto widths. The command value handlers
' store the text first and then colour the cell white or red, using a validity check chosen by
' RepresentationAndControlType.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports TalvaLor
Imports ECTBaseClassLibrary.ComunicationModule
Imports VallaLin
Imports ECTCommLibrary.CommunicationModule
Imports ECTCommon.CustomListModule
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports LorneDor
Imports NetComm
Imports DisplayControl

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm



#Region "Gauge Behaviour Handlers"

    ''' <summary>
    ''' Handles the custom minimum on gauge row 9 and the custom maximum on row 11 independently.
    ''' Each value is clamped into the database range DtbLimMinimum_ING_scaled to
    ''' DtbLimMaximum_ING_scaled. For example, with limits 0 and 100, a typed 150 becomes 100 and
    ''' the cell is rewritten as text through NUM_to_STRINGA_decimali_significativi with 10 and ".".
    ''' The minimum is never compared with the maximum.
    ''' </summary>
    Public Sub Verifica_GaugeCustomMinimumMaximum()


        ' When PanelFlags(9) is True, the row is not read and the stored minimum stays as it was.
        If DisplayWindowManager.PanelFlags(9) = False Then
            Dim MinimumC As Double
            Dim RetBool As Boolean

            Try
                ' The RetBool output of ValVirgoleDouble is not inspected, so only an exception
                ' leads to the fallback below.
                MinimumC = ValVirgoleDouble(CStr(_gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value), RetBool)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                ' On a parse exception, the database minimum becomes the value and is shown in the
                ' cell, so the clamps that follow leave it unchanged.
                MinimumC = DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled
                _gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MinimumC, 10, ".")
            End Try

            ' The lower clamp runs before the upper clamp, and each one rewrites the cell text so
            ' the grid matches the number kept.
            If MinimumC < DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled Then
                MinimumC = DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled
                _gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MinimumC, 10, ".")
            End If

            If MinimumC > DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled Then
                MinimumC = DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled
                _gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MinimumC, 10, ".")
            End If

            ' _modified is raised only on a real difference, so running the check again over
            ' unchanged cells does not mark the window as edited.
            If DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled <> MinimumC Then
                DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled = MinimumC
                _modified = True
            End If

        End If

        ' Repeats the minimum logic for row 11, but a parse failure falls back to the database
        ' maximum instead of the minimum.
        If DisplayWindowManager.PanelFlags(11) = False Then
            Dim MaximumC As Double
            Dim RetBool As Boolean

            Try
                MaximumC = ValVirgoleDouble(CStr(_gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value), RetBool)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                MaximumC = DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled
                _gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MaximumC, 10, ".")
            End Try

            ' The maximum is bounded below by the database minimum, not by the custom minimum from
            ' row 9. A custom maximum below the custom minimum therefore passes this check.
            If MaximumC < DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled Then
                MaximumC = DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled
                _gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MaximumC, 10, ".")
            End If

            If MaximumC > DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled Then
                MaximumC = DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled
                _gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(MaximumC, 10, ".")
            End If

            If DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled <> MaximumC Then
                DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled = MaximumC
                _modified = True
            End If

        End If
    End Sub
#End Region

#Region "Display Behaviour Handlers"
    ''' <summary>
    ''' Copies the text of scaling row 12 into CustomFormat. It needs the row to be enabled,
    ''' RowFlags(12) to be False and the grid to hold more than 12 rows. An empty cell becomes "".
    ''' </summary>
    Public Sub Verifica_CustomFormat()
        If EnabledRow(ScalingGrid, 12) Then


            If Not DisplayWindowManager.RowFlags(12) Then

                ' Index 12 exists only when there are at least 13 rows. A grid with 12 rows,
                ' numbered 0 to 11, skips the update.
                If ScalingGrid.Rows.Count > 12 Then
                    Dim Custom_Format As String

                    If ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value Is Nothing Then
                        Custom_Format = ""
                    Else
                        Custom_Format = CStr(ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value)

                    End If
                    ' Setting a Nothing CustomFormat to "" lets Equals be called on it, and it
                    ' makes a Nothing format and an empty cell compare as equal.
                    If DisplayWindowManager.CurrentWindow.CustomFormat Is Nothing Then DisplayWindowManager.CurrentWindow.CustomFormat = ""

                    If DisplayWindowManager.CurrentWindow.CustomFormat.Equals(Custom_Format) = False Then

                        DisplayWindowManager.CurrentWindow.CustomFormat = Custom_Format
                        ' Whenever the format text changes, the three LarghezzaTesto values are
                        ' set to zero. A unit change below does the same.
                        DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                        DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                        DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0

                        _modified = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Verifica_CustomFormat for scaling row 14, storing the text in CustomAuxiliaryText
    ''' under the same three guards.
    ''' </summary>
    Public Sub Verifica_CustomUnit()

        If EnabledRow(ScalingGrid, 14) Then


            If Not DisplayWindowManager.RowFlags(14) Then

                If ScalingGrid.Rows.Count > 14 Then
                    Dim MeasurementUnit As String

                    If ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value Is Nothing Then
                        MeasurementUnit = ""
                    Else
                        MeasurementUnit = CStr(ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value)

                    End If

                    ' For a String, "= Nothing" is a text comparison in VB, so it is also true for
                    ' an existing "". In both cases the result is "", and Equals below always gets
                    ' a non-null string.
                    If DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = Nothing Then DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = ""

                    If DisplayWindowManager.CurrentWindow.CustomAuxiliaryText.Equals(MeasurementUnit) = False Then

                        DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = MeasurementUnit
                        DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                        DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                        DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0

                        _modified = True
                    End If
                End If
            End If
        End If


    End Sub
#End Region

#Region "Slider Behaviour Handlers"
    ''' <summary>
    ''' Rows 0 to 4 of SliderGrid each map to one CurrentWindow slider setting. Each row is guarded
    ''' by EnabledRow and by the ItemFlags entry with the same index.
    ''' </summary>
    Public Sub Verifica_SliderCustomManagement()
        If EnabledRow(SliderGrid, 0) Then


            If Not DisplayWindowManager.ItemFlags(0) Then

                ' CBool turns an empty cell (Nothing) into False. The cell is converted without a
                ' Try, unlike the numeric handlers.
                Dim ManualSlider As Boolean = CBool(SliderGrid.Rows(0).Cells(_valueColumnIndex).Value)

                If DisplayWindowManager.CurrentWindow.CustomSliderManagement.Equals(ManualSlider) = False Then
                    DisplayWindowManager.CurrentWindow.CustomSliderManagement = ManualSlider
                    _modified = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Row 1 drives SliderEnabled using the same guard-compare-store pattern as row 0.
    ''' </summary>
    Public Sub Verifica_CustomSliderEnabled()
        If EnabledRow(SliderGrid, 1) Then


            If Not DisplayWindowManager.ItemFlags(1) Then

                Dim SliderEnabled As Boolean = CBool(SliderGrid.Rows(1).Cells(_valueColumnIndex).Value)

                If DisplayWindowManager.CurrentWindow.SliderEnabled.Equals(SliderEnabled) = False Then
                    DisplayWindowManager.CurrentWindow.SliderEnabled = SliderEnabled
                    _modified = True
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Row 2 drives SliderNonAutomaticDisabling, and the change is recorded only when the Boolean
    ''' differs.
    ''' </summary>
    Public Sub Verifica_CustomSliderManualDisabling()
        If EnabledRow(SliderGrid, 2) Then

            If Not DisplayWindowManager.ItemFlags(2) Then

                Dim ManualSliderUpdate As Boolean = CBool(SliderGrid.Rows(2).Cells(_valueColumnIndex).Value)

                If DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling.Equals(ManualSliderUpdate) = False Then
                    DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling = ManualSliderUpdate
                    _modified = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the maximum change percentage from row 3 as an integer and keeps it in the range 1 to
    ''' 100. For example, 0 becomes 1 and 250 becomes 100. Unparsable text becomes
    ''' LorneNex.CONST_DEFAULT_maxchangesteppercentage and is then clamped like any other value.
    ''' </summary>
    Public Sub Verifica_CustomSliderMaxChangePerc()
        If EnabledRow(SliderGrid, 3) Then

            If SliderGrid IsNot Nothing AndAlso SliderGrid.Rows(3) IsNot Nothing Then
                If Not DisplayWindowManager.ItemFlags(3) Then
                    Dim maxchangepercentage As Integer

                    Try
                        ' CInt rounds a fractional number to the nearest integer, and a .5 goes to
                        ' the even neighbour: 2.5 gives 2 and 3.5 gives 4.
                        maxchangepercentage = CInt(SliderGrid.Rows(3).Cells(_valueColumnIndex).Value)
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        maxchangepercentage = LorneNex.CONST_DEFAULT_maxchangesteppercentage
                        ' The default is written back as text so the cell shows the number
                        ' actually used.
                        SliderGrid.Rows(3).Cells(_valueColumnIndex).Value = maxchangepercentage.ToString
                    End Try

                    ' Each clamp rewrites the cell, so after this block the grid always displays a
                    ' value between 1 and 100.
                    If maxchangepercentage < 1 Then
                        maxchangepercentage = 1
                        SliderGrid.Rows(3).Cells(_valueColumnIndex).Value = maxchangepercentage.ToString
                    End If

                    If maxchangepercentage > 100 Then
                        maxchangepercentage = 100
                        SliderGrid.Rows(3).Cells(_valueColumnIndex).Value = maxchangepercentage.ToString
                    End If


                    If DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange <> maxchangepercentage Then
                        DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange = maxchangepercentage
                        _modified = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Row 4 drives SliderChangeInstantlyApplied, using the same pattern as the other Boolean
    ''' slider rows.
    ''' </summary>
    Public Sub Verifica_CustomSliderChangeImmediatelyApplied()
        If EnabledRow(SliderGrid, 4) Then


            If Not DisplayWindowManager.ItemFlags(4) Then

                Dim CustomSliderChangeImmediatelyApplied As Boolean = CBool(SliderGrid.Rows(4).Cells(_valueColumnIndex).Value)

                If DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied.Equals(CustomSliderChangeImmediatelyApplied) = False Then
                    DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied = CustomSliderChangeImmediatelyApplied
                    _modified = True
                End If
            End If
        End If
    End Sub
#End Region


#Region "Commands Behaviour Handlers"
    ''' <summary>
    ''' Command row 0 drives CommandEnabled, guarded by EnabledRow and ZoneFlags(0).
    ''' </summary>
    Public Sub Verifica_CommandEnable()
        If EnabledRow(CommandGrid, 0) Then


            If Not DisplayWindowManager.ZoneFlags(0) Then

                Dim CommandEnabled As Boolean = CBool(CommandGrid.Rows(0).Cells(_valueColumnIndex).Value)

                If DisplayWindowManager.CurrentWindow.CommandEnabled.Equals(CommandEnabled) = False Then
                    DisplayWindowManager.CurrentWindow.CommandEnabled = CommandEnabled
                    _modified = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the ON command text from row 1 and then colours the cell by validity. No flag array
    ''' guards this row, so any enabled row is stored. Type 1024 is always white, and any type not
    ''' listed is always red.
    ''' </summary>
    Public Sub Verifica_CommandValue_ON()

        If EnabledRow(CommandGrid, 1) Then

            Dim CommandvalueON As String = ""
            If CommandGrid.Rows(1).Cells(_valueColumnIndex).Value Is Nothing Then
                CommandvalueON = ""
            Else
                CommandvalueON = CStr(CommandGrid.Rows(1).Cells(_valueColumnIndex).Value)

            End If


            If DisplayWindowManager.CurrentWindow.CommandValue_ON Is Nothing Then DisplayWindowManager.CurrentWindow.CommandValue_ON = ""

            ' The value is saved before it is validated, so an invalid entry is still stored and
            ' only the red background marks it.
            If DisplayWindowManager.CurrentWindow.CommandValue_ON.Equals(CommandvalueON) = False Then

                DisplayWindowManager.CurrentWindow.CommandValue_ON = CommandvalueON
                _modified = True
            End If

            Select Case DisplayWindowManager.CurrentWindow.RepresentationAndControlType

                ' For type 768, a trailing "b" is added to the local copy only before ValidBinary
                ' runs. For example, "1010" is tested as "1010b" while "1010" stays stored. An
                ' empty value is passed to ValidBinary unchanged.
                Case 768
                    If Len(CommandvalueON) > 0 Then
                        If CommandvalueON.EndsWith("b") = False Then
                            CommandvalueON = CommandvalueON & "b"
                        End If
                    End If
                    If ValidBinary(CommandvalueON) = True Then
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If


                ' Types 512 and 1280 share the ValidEsa0x check, and types 0 and 256 share
                ' ValidDecimal.
                Case 512, 1280
                    If ValidEsa0x(CommandvalueON) = True Then
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If

                Case 0, 256
                    If ValidDecimal(CommandvalueON) = True Then
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If

                Case 1024
                    CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.White
                Case Else
                    CommandGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = Color.Red
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Handles the OFF command text on row 2 the same way as ON. The difference is that blank or
    ''' whitespace-only text counts as valid in every checked branch, so the OFF value may be left
    ''' empty. StringaNonNull supplies the string in place of the explicit Nothing test.
    ''' </summary>
    Public Sub Verifica_CommandValue_OFF()
        If EnabledRow(CommandGrid, 2) Then

            Dim CommandvalueOFF As String = StringaNonNull(CommandGrid.Rows(2).Cells(_valueColumnIndex).Value)

            If DisplayWindowManager.CurrentWindow.CommandValue_OFF Is Nothing Then DisplayWindowManager.CurrentWindow.CommandValue_OFF = ""

            If DisplayWindowManager.CurrentWindow.CommandValue_OFF.Equals(CommandvalueOFF) = False Then

                DisplayWindowManager.CurrentWindow.CommandValue_OFF = CommandvalueOFF
                _modified = True
            End If

            Select Case DisplayWindowManager.CurrentWindow.RepresentationAndControlType

                Case 768
                    ' Emptiness is tested on the trimmed text. A whitespace-only entry such as "
                    ' " gets no "b" suffix and turns white through the Trim = "" test.
                    If Len(CommandvalueOFF.Trim) > 0 Then
                        If CommandvalueOFF.EndsWith("b") = False Then
                            CommandvalueOFF = CommandvalueOFF & "b"
                        End If
                    End If
                    ' Or evaluates both operands, so ValidBinary still runs on blank input before
                    ' the blank test accepts it.
                    If (ValidBinary(CommandvalueOFF) = True) Or (CommandvalueOFF.Trim = "") Then
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If

                Case 512, 1280
                    ' Hexadecimal types accept either text that passes ValidEsa0x or blank text.
                    If (ValidEsa0x(CommandvalueOFF) = True) Or (CommandvalueOFF.Trim = "") Then
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If

                Case 0, 256
                    ' Decimal types accept either text that passes ValidDecimal or blank text.
                    If (ValidDecimal(CommandvalueOFF) = True) Or (CommandvalueOFF.Trim = "") Then
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else
                        CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                    End If

                Case 1024
                    CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.White
                Case Else
                    CommandGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.Red
            End Select
        End If

    End Sub

#End Region

End Class
End Namespace
