' Checks the declared byte size of a calibration symbol against a size computed from its
' breakpoint counts, its type and the equi-spaced flag. PopulateFieldsFromCurrentRow copies the
' counts from the navigator's current row into the controls, and UpdateSizeResult turns those
' controls into a value count, a byte size and a red or white mismatch colour against SizeLab. The
' event handlers rerun UpdateSizeResult when the type, a count or the flag changes, but never for
' the "Channels" table. The handlers use each control's Enabled property to block nested
' recomputes, and they log exceptions instead of raising them.
Imports GallaNor.CommonModuleAC

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region "Felder aus aktueller Zeile"
    ''' <summary>
    ''' Fills the count controls from the current row according to the active table, giving curves
    ''' one axis and maps or cuboids two. A PlusValue text is "0" for the listed types and otherwise
    ''' equals its axis count. The matching UpdateSizeResult branch then reads these values back.
    ''' </summary>
    Private Sub PopulateFieldsFromCurrentRow()
        ' Throws if the binding source has no current item or that item is not a DataRowView.
        Dim CurrentRow As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        Dim SingleValueNByteSize As Integer = CInt(CurrentRow("NByteSingleValue"))
        Dim TypeValue As Integer = CInt(CurrentRow("Type"))

        Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName

            Case "CalibrationSharedAxes"

                ' A shared axis uses only the first breakpoint count, so every extra term is
                ' zeroed.
                BreakPoint1_Count.Value = CInt(CurrentRow("BreakPoint1_Count"))
                BreakPoint1_CountPlusValue.Text = "0"
                BreakPoint2_Count.Value = 0
                BreakPoint2_CountPlusValue.Text = "0"

            Case "CalibrationCurves"

                BreakPoint1_Count.Value = CInt(CurrentRow("BreakPoint1_Count"))

                Select Case CInt(CurrentRow("Type"))

                    ' These curve types add no second block of values. Every other type reserves
                    ' one extra value for each breakpoint.
                    Case 62, 64, 67, 72, 74
                        BreakPoint1_CountPlusValue.Text = "0"

                    Case Else
                        BreakPoint1_CountPlusValue.Text = CInt(CurrentRow("BreakPoint1_Count")).ToString

                End Select

                BreakPoint2_Count.Value = 0
                BreakPoint2_CountPlusValue.Text = "0"
                EquiSpacedCheckBox.Checked = CBool(CurrentRow("EquiSpaced"))

            Case "CalibrationMaps", "CalibrationCuboids"

                BreakPoint1_Count.Value = CInt(CurrentRow("BreakPoint1_Count"))
                BreakPoint2_Count.Value = CInt(CurrentRow("BreakPoint2_Count"))

                Select Case CInt(CurrentRow("Type"))

                    ' These are the two-axis types that add nothing beyond the X*Y grid.
                    Case 63, 65, 68, 73, 75
                        BreakPoint1_CountPlusValue.Text = "0"
                        BreakPoint2_CountPlusValue.Text = "0"

                    Case Else
                        BreakPoint1_CountPlusValue.Text = CInt(CurrentRow("BreakPoint1_Count")).ToString
                        BreakPoint2_CountPlusValue.Text = CInt(CurrentRow("BreakPoint2_Count")).ToString

                End Select

                EquiSpacedCheckBox.Checked = CBool(CurrentRow("EquiSpaced"))

        End Select

    End Sub
#End Region

#Region "Tabellen Gösse ermitteln"
    ''' <summary>
    ''' Recomputes the expected element count and byte size from the controls, not from the row. It
    ''' also rewrites the PlusValue texts, so a type change or an equi-spaced change overrides what
    ''' PopulateFieldsFromCurrentRow set.
    ''' </summary>
    Private Sub UpdateSizeResult()
        ApplyDimensionsLayout()

        Dim SingleValueNByteSize As Integer

        ' The per-value byte width used as the multiplier comes from
        ' CalibrationImporter.RetryCount.
        SingleValueNByteSize = DeviceCalibration.CalibrationImporter.RetryCount

        'Tabellen Wert/Werte ermitteln
        Dim TypeValue As Integer
        Dim ValueCount As Integer = 0
        Dim ValueSize As Integer = 0

        TypeValue = CInt(TYPES_LIST.SelectedValue)

        ' Only types 2 and 3 may be equi-spaced. For any other type the flag is cleared before it
        ' is disabled, so clearing it can raise EquiSpacedChanged while the box is still enabled.
        ' Types 2 and 3 are also the only place the box is enabled again after EquiSpacedChanged
        ' disables it.
        Select Case TypeValue

            Case 2, 3 'Value, Array

                EquiSpacedCheckBox.Enabled = True

            Case Else

                EquiSpacedCheckBox.Checked = False
                EquiSpacedCheckBox.Enabled = False

        End Select

        Select Case DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName

            Case "CalibrationSharedAxes"


                ' The PlusValue text comes from PopulateFieldsFromCurrentRow, which sets it to "0"
                ' for shared axes, so the count is normally just BreakPoint1_Count.
                ValueCount = BreakPoint1_Count.Value + CInt(BreakPoint1_CountPlusValue.Text)

                ValueSize = ValueCount * SingleValueNByteSize

                ValueCountResult.Text = ValueCount.ToString
                NByteSingleValueMultiplier.Text = SingleValueNByteSize.ToString
                SizeResult.Text = ValueSize.ToString

                ' Red marks a mismatch between the declared size and the computed size. CInt
                ' throws on a non-numeric label, and the calling handler logs the error.
                If CInt(SizeLab.Text) <> ValueSize Then
                    SizeResult.BackColor = Color.Red
                Else
                    SizeResult.BackColor = Color.White
                End If


            Case "CalibrationCurves"

                Select Case TypeValue

                    Case 62, 64, 67, 72, 74
                        'X,Y,NArray,Value,NArray
                        BreakPoint1_CountPlusValue.Text = "0"

                    Case Else

                        Select Case EquiSpacedCheckBox.Checked

                            Case True
                                BreakPoint1_CountPlusValue.Text = "0"

                            Case False
                                BreakPoint1_CountPlusValue.Text = BreakPoint1_Count.Value.ToString

                        End Select

                End Select

                ' With 8 breakpoints, neither a listed type nor equi-spaced, PlusValue is 8 and
                ' the count is 16. With a 4-byte multiplier the size is 64. Equi-spaced gives 8
                ' and 32.
                ValueCount = BreakPoint1_Count.Value + CInt(BreakPoint1_CountPlusValue.Text)

                ValueSize = ValueCount * SingleValueNByteSize

                ValueCountResult.Text = ValueCount.ToString
                NByteSingleValueMultiplier.Text = SingleValueNByteSize.ToString
                SizeResult.Text = ValueSize.ToString

                If CInt(SizeLab.Text) <> ValueSize Then
                    SizeResult.BackColor = Color.Red
                Else
                    SizeResult.BackColor = Color.White
                End If

            Case "CalibrationMaps", "CalibrationCuboids"

                'Länge ermitteln Map
                'BP1_Count = X-Achse, BP2_Count = Y-Achse
                'i.e. X = 4  Y=5
                'Values/Factors= X*Y --> 20


                Select Case TypeValue
                    Case 63, 65, 68, 73, 75
                        ' X,Y,NArray,NArray,value
                        BreakPoint1_CountPlusValue.Text = "0"
                        BreakPoint2_CountPlusValue.Text = "0"

                    Case Else

                        Select Case EquiSpacedCheckBox.Checked

                            Case True
                                BreakPoint1_CountPlusValue.Text = "0"
                                BreakPoint2_CountPlusValue.Text = "0"

                            Case False
                                BreakPoint1_CountPlusValue.Text = BreakPoint1_Count.Value.ToString
                                BreakPoint2_CountPlusValue.Text = BreakPoint2_Count.Value.ToString

                        End Select

                End Select

                ' With X=4 and Y=5, not equi-spaced and not a listed type, the count is
                ' 4*5+4+5=29, or 58 bytes at 2 bytes each. Equi-spaced or a listed type gives 20.
                ValueCount = BreakPoint1_Count.Value * BreakPoint2_Count.Value _
                           + CInt(BreakPoint1_CountPlusValue.Text) + CInt(BreakPoint2_CountPlusValue.Text)

                ValueSize = ValueCount * SingleValueNByteSize

                ValueCountResult.Text = ValueCount.ToString
                NByteSingleValueMultiplier.Text = SingleValueNByteSize.ToString

                SizeResult.Text = ValueSize.ToString

                If CInt(SizeLab.Text) <> ValueSize Then
                    SizeResult.BackColor = Color.Red
                Else
                    SizeResult.BackColor = Color.White
                End If

        End Select

    End Sub
#End Region

#Region "Ereignisse"
    ''' <summary>
    ''' Runs only for tables other than "Channels" and only when a type is selected. CInt of a
    ''' missing SelectedValue yields 0, so that case is skipped.
    ''' </summary>
    Private Sub TypesListChanged(sender As Object, e As EventArgs) Handles TYPES_LIST.SelectedIndexChanged
        If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName <> "Channels" Then
            If TYPES_LIST.Enabled Then
                ' Disabling the combo first makes any selection change raised during the recompute
                ' fail the Enabled check above. It is re-enabled even when the recompute fails.
                TYPES_LIST.Enabled = False
                If CInt(TYPES_LIST.SelectedValue) > 0 Then
                    Try
                        UpdateSizeResult()
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                    End Try
                End If
                TYPES_LIST.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting BreakPoint1_Count.Value in PopulateFieldsFromCurrentRow also raises this handler, so
    ''' a row change recomputes as long as the control is enabled and a type is selected.
    ''' </summary>
    Private Sub BreakPoint1CountChanged(sender As Object, e As EventArgs) Handles BreakPoint1_Count.ValueChanged
        If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName <> "Channels" Then
            If BreakPoint1_Count.Enabled Then
                If CInt(TYPES_LIST.SelectedValue) > 0 Then
                    Try
                        Dim CurrentRow As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                        UpdateSizeResult()
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the first breakpoint handler for the second axis, which only the map and cuboid
    ''' branches use.
    ''' </summary>
    Private Sub BreakPoint2CountChanged(sender As Object, e As EventArgs) Handles BreakPoint2_Count.ValueChanged
        If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName <> "Channels" Then
            If BreakPoint2_Count.Enabled Then
                If CInt(TYPES_LIST.SelectedValue) > 0 Then
                    Try
                        Dim CurrentRow As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                        UpdateSizeResult()
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                    End Try
                End If
            End If
        End If
    End Sub

    Private Sub EquiSpacedChanged(sender As Object, e As EventArgs) Handles EquiSpacedCheckBox.CheckedChanged
        If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.TableName <> "Channels" Then
            If EquiSpacedCheckBox.Enabled Then
                ' Disabling the box stops the recompute's own Checked change from re-entering this
                ' handler. It stays disabled unless UpdateSizeResult sees type 2 or 3.
                EquiSpacedCheckBox.Enabled = False
                Try
                    UpdateSizeResult()
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
            End If
        End If
    End Sub
#End Region

#Region "Hilfsfunktionen"
    ''' <summary>
    ''' Binds a lookup table's default view to a combo. The value comes from the "ID" column and the
    ''' display text from the column named by Extern_LinguaSel.
    ''' </summary>
    Private Sub BindComboBox(Table As DataTable, Combo As ComboBox)
        Dim Source As New BindingSource()
        Dim TableView As DataView = Table.DefaultView
        Source.DataSource = TableView
        ' The combo is disabled while DataSource and the members are set, so a handler that checks
        ' Enabled, such as TypesListChanged, ignores the selection changes raised by binding.
        Combo.Enabled = False
        Combo.DataSource = Source.DataSource
        Combo.DisplayMember = Generico.SharedVars.Extern_LinguaSel
        Combo.ValueMember = "ID"
        Combo.Enabled = True
        Combo.Refresh()
    End Sub

    ''' <summary>
    ''' Returns True when the column name is not listed in _columnNames, with a case-sensitive match
    ''' for a plain string list.
    ''' </summary>
    Private Function IsNotExcluded(ColumnName As String) As Boolean
        Return Not _columnNames.Contains(ColumnName)
    End Function

    ''' <summary>
    ''' Polls the shared _closeRequested flag on each tick and closes the form once the flag is set.
    ''' </summary>
    Private Sub MainTimerAsTimersTimer_Tick(sender As Object, e As EventArgs) Handles MainTimerAsTimersTimer.Tick
        Try
            If WindowMessaging.WindowMessageStateModule._closeRequested Then Close()
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the main timer first so a tick cannot call Close again during shutdown. It then stores
    ''' the grid's column widths under "ValidationList".
    ''' </summary>
    Private Sub HandleFormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        GetMainTimer().Stop()
        DeviceCalibration.CalibrationImporter.SaveDataGridColumnWidths("ValidationList", CurrentTableGrid)
    End Sub
#End Region

End Class
End Namespace
