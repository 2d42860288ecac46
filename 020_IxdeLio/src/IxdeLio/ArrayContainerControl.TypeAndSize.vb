' Keeps the array editor's type choices, single-value byte size and theoretical size in step with
' the array row currently selected in MyNavigator. AggiornaTipoInListaArray filters the device's
' calibration-object type tables by array kind and, on ELF-oriented devices, by the row's
' NbyteSingleValue. It then hands the filtered table to FillTypeLlist, which rebuilds the parallel
' TypeNameList and TypeIDList and pushes the names into item 30 of ArrayBar.
' AggiornaNBytesSingleValueArray works the other way: from the type ID in ArrayTypeJocker it
' derives the byte size, shows it in item 12 and writes it back to the row.
' AggiornaSizeTeoricaArray uses that byte size, the type and the point counts to compute the
' expected size, shows it in item 11 and flags item 5 when it differs from the stored NByte.
Imports TorriRix
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports DevComponents.DotNetBar
Imports ECTDbClassLibrary
Imports TelvaVik
Imports ECTASAP2If
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports Remotable32AgentInterface
Imports Remotable32AgentStartStop
Imports System.Runtime.CompilerServices
Imports System.ComponentModel.Design
Imports DeviceContext
Imports DeviceEditorControlRegistry

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits UserControl


    ''' <summary>
    ''' Questo metodo gestisce la combo della selezione del tipo nel caso Elf Oriented.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AggiornaTipoInListaArray()
        ' Holds the selected type ID as text, left-padded to two digits.
        Dim Key_String_inizializzatoTrim As String

        ' Nothing is filtered or shown until the navigator has been initialised. After that, the
        ' type name in item 30 is refreshed even on devices that are not ELF-oriented, where the
        ' type list is left as it was.
        If Navigator_inizializzato = True Then
            'Nel caso sia ElfOriented si esegue la selezione in base a 2 elementi:
            '1)   la dimensione di singolo valore (1, 2)
            '2)   la categoria di calibrazione (SHAREDAXES, CURVES, MAPS, CUBOIDS)
            If ActiveDevice.CurrentDevice.ElfOriented = True Then
                ' The row's single-value size picks the ID set: 1 keeps only one-byte types, 2
                ' keeps only two-byte types, and any other value, such as the 0 given to a row
                ' without an address, offers the union of both. For example, size 2 with
                ' _arrayKind 1 leaves IDs 04, 64 and 74. These sets must match the ID-to-size
                ' cases in AggiornaNBytesSingleValueArray.
                Select Case Convert.ToInt32(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NbyteSingleValue"))
                    Case 1
                        ' _arrayKind chooses which device type table is filtered and shown; a
                        ' value outside 0 to 3 changes nothing.
                        Select Case _arrayKind
                            Case 0 'SHARED_AXES
                                ' The filter is applied from ControlRegistry.BackupData into the
                                ' device's own table for this kind, and FillTypeLlist then lists
                                ' whatever rows that table's default view exposes.
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='60')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.SharedAxesTypes)
                            Case 1 'CURVES
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='02' OR ID='07' OR ID='62' OR ID='67' OR ID='72')", ActiveDevice.CurrentDevice.CurvesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CurvesTypes)
                            Case 2 'MAPS
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='08' OR ID='63' OR ID='68' OR ID='73' OR ID='73')", ActiveDevice.CurrentDevice.MapsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.MapsTypes)
                            Case 3 'CUBOIDS
                                ' Cuboids use ID 03, which also appears in the maps set; the
                                ' two-byte branch likewise gives cuboids 05, which maps also use.
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CuboidsTypes)
                        End Select


                    Case 2
                        Select Case _arrayKind
                            Case 0 'SHARED_AXES
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='61')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.SharedAxesTypes)
                            Case 1 'CURVES
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='04' OR ID='64' OR ID='74')", ActiveDevice.CurrentDevice.CurvesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CurvesTypes)
                            Case 2 'MAPS
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='05' OR ID='65' OR ID='75')", ActiveDevice.CurrentDevice.MapsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.MapsTypes)
                            Case 3 'CUBOIDS
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='05')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CuboidsTypes)
                        End Select

                    ' Reached for any size other than 1 or 2, so every one-byte and two-byte ID
                    ' for the kind is offered.
                    Case Else
                        Select Case _arrayKind
                            Case 0 'SHARED_AXES
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='60' OR ID='61')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.SharedAxesTypes)
                            Case 1 'CURVES
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='62' OR ID='64' OR ID='67' OR ID='72' OR ID='74')", ActiveDevice.CurrentDevice.CurvesTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CurvesTypes)
                            Case 2 'MAPS
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='63' OR ID='65' OR ID='68' OR ID='73' OR ID='75')", ActiveDevice.CurrentDevice.MapsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.MapsTypes)
                            Case 3 'CUBOIDS
                                ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                FillTypeLlist(ActiveDevice.CurrentDevice.CuboidsTypes)
                        End Select
                End Select


            End If
            ' PadLeft only adds zeros to text shorter than two characters, so "5" becomes "05",
            ' and CInt turns it back into 5 for GetTypeNameById.
            Key_String_inizializzatoTrim = ArrayTypeJocker.Text.PadLeft(2, "0"c)


            ' Item 30 is given the name for the current type ID in its third argument; it is the
            ' same item whose list FillTypeLlist fills through the fourth.
            ArrayBar.ChangeItem(30, Nothing, GetTypeNameById(CInt(Key_String_inizializzatoTrim)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub

    '[15/02/2010]: AGGIUNTO PER ELF
    Public Sub AggiornaNBytesSingleValueArray()
        ' Val returns a Double and parses leniently: "62" gives 62, while empty or non-numeric
        ' text gives 0, which falls to Case Else.
        Dim Tipo As Double

        ' Before the navigator is initialised, neither ArrayBar nor the row is touched.
        If Navigator_inizializzato = True Then

            Tipo = Val(ArrayTypeJocker.Text)
            ' Each known type ID maps to a fixed single-value size. IDs 60, 2, 3, 7, 8, 62, 63,
            ' 67, 68, 72 and 73 are one-byte types, and 61, 4, 5, 64, 65, 74 and 75 are two-byte
            ' types. These must agree with the ID sets used in AggiornaTipoInListaArray.
            Select Case Tipo


                Case 60
                    ' On an ELF-oriented device, a row whose Address is empty gets size 0 instead
                    ' of the type's size, both in item 12 and in the row. With a non-ELF device or
                    ' a filled address, the type's size is used. A size of 0 makes
                    ' AggiornaTipoInListaArray offer the IDs of both sizes.
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        ' The row is assigned only when its value differs, so a row that already
                        ' holds the right size is not written again.
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "1", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1

                    End If
                    ' Item 10 gets False in its third, fifth and sixth arguments for every type
                    ' except 2 and 3.
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 61
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "2", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2

                    End If
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 2, 3
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "1", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1

                    End If
                    ' Types 2 and 3 are the only ones passing True in the fifth and sixth
                    ' arguments of item 10, and they leave its third argument as Nothing.
                    ArrayBar.ChangeItem(10, Nothing, Nothing, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 4, 5
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "2", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2

                    End If
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 7, 8
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "1", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1

                    End If
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 62, 63, 67, 68, 72, 73
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "1", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1

                    End If
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Case 64, 65, 74, 75
                    If ActiveDevice.CurrentDevice.ElfOriented And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                        ArrayBar.ChangeItem(12, Nothing, "0", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    Else
                        ArrayBar.ChangeItem(12, Nothing, "2", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2

                    End If
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ' An unknown type leaves item 12 and the row's NByteSingleValue untouched and only
                ' resets item 10.
                Case Else
                    ArrayBar.ChangeItem(10, Nothing, False, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End Select
        End If
    End Sub

    '15/02/2010: METODO PER AGGIORNARE IL VALORE DI SIZE IN CASO DI CAMBIO
    Public Sub AggiornaSizeTeoricaArray(ByVal NomeTabella As String)
        ' Despite its name, this holds the first point count for every array kind and is passed as
        ' the first argument of DbCalculatedOverallSize.
        Dim MyLocalSharedAxesNData As Integer
        ' The second count is set only for maps and cuboids; it stays 0 for shared axes and
        ' curves.
        Dim MyLocalCurvesNData As Integer
        ' Passed as the third argument: 1 for cuboids and 0 for the other kinds.
        Dim MyLocalMapsNData_NAxes As Integer
        Dim OldSize, NuovoSizeTeorico As Integer
        Dim NBytesSingleValue As Integer
        Dim EquiSpaced As Boolean
        Dim MyLocalData As Integer

        ' With no current row there is nothing to size, so the method returns before touching
        ' ArrayBar.
        If MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
        MyLocalSharedAxesNData = 0
        MyLocalCurvesNData = 0
        MyLocalMapsNData_NAxes = 0

        Select Case _arrayKind
            Case 0 'SHARED_AXES
                ' Each kind reads the "Count" statistic from its own ControlRegistry getter, and
                ' maps and cuboids take a second count from the Bp2 getter. For example, a map
                ' with counts 8 and 4 passes 8, 4 and 0 as the three counts.
                MyLocalSharedAxesNData = CInt(ControlRegistry.GetSharedAxesBp1().GetStatisticValue("Count"))
            Case 1 'CURVES
                MyLocalSharedAxesNData = CInt(ControlRegistry.GetCurvesBp1().GetStatisticValue("Count"))
            Case 2 'MAPS
                MyLocalSharedAxesNData = CInt(ControlRegistry.GetMapsBp1().GetStatisticValue("Count"))
                MyLocalCurvesNData = CInt(ControlRegistry.GetMapsBp2().GetStatisticValue("Count"))
            Case 3 'CUBOIDS
                MyLocalSharedAxesNData = CInt(ControlRegistry.GetCuboidsBp1().GetStatisticValue("Count"))
                MyLocalCurvesNData = CInt(ControlRegistry.GetCuboidsBp2().GetStatisticValue("Count"))
                MyLocalMapsNData_NAxes = 1


        End Select

        ' If either read fails, the message is logged and the method carries on; any value not yet
        ' read stays 0, which then feeds the size calculation and the comparison.
        Try
            OldSize = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByte"))
            NBytesSingleValue = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue"))

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
        EquiSpaced = False
        ' Tables without an EquiSpaced column are treated as not equispaced.
        If CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("EquiSpaced") Then EquiSpaced = CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row("EquiSpaced"))

        MyLocalData = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("Type"))
        ' The expected size is computed from the three counts, the single-value byte size,
        ' equispacing and the row's type.
        NuovoSizeTeorico = ActiveDevice.CurrentDevice.DbCalculatedOverallSize(MyLocalSharedAxesNData, MyLocalCurvesNData, MyLocalMapsNData_NAxes, NBytesSingleValue, EquiSpaced, MyLocalData)
        ' Str puts a leading space before a non-negative number, which Trim removes, so 24 is
        ' shown as "24".
        ArrayBar.ChangeItem(11, Nothing, Trim(Str(NuovoSizeTeorico)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' The computed size is compared with the stored NByte. For example, a computed 24 against
        ' a stored 20 marks item 5 in error and reports the "Home" status as False; when they
        ' match, the error is cleared and True is reported.
        If NuovoSizeTeorico <> OldSize Then
            ArrayBar.SetItemIsInError(5, True)
            ArrayBPPrefixStatusChanged("Home", False)
        Else
            ArrayBar.SetItemIsInError(5, False)
            ArrayBPPrefixStatusChanged("Home", True)
        End If

    End Sub

    Public Sub FillTypeLlist(ByVal dt As DataTable)
        Dim MyRow As DataRow

        ' Both lists are cleared together and filled in the same loop, so the name at index i in
        ' TypeNameList belongs to the ID at index i in TypeIDList. An empty table leaves both
        ' lists empty.
        TypeNameList.Clear()
        TypeIDList.Clear()

        ' Reading through DefaultView means any row filter or sort set on the view decides which
        ' rows appear and in what order; ToTable copies those rows into a new table before
        ' iterating.
        For Each MyRow In dt.DefaultView.ToTable.Rows
            ' The name column is chosen by language number, with Trim removing Str's leading
            ' space: with extern_Selected_Language 2, the column read is "L2".
            TypeNameList.Add(CStr(MyRow("L" & Trim(Str(Generico.SharedVars.extern_Selected_Language)))))
            TypeIDList.Add(CInt(MyRow("ID")))
        Next

        ' The names go to item 30 as its list, while the matching IDs stay in TypeIDList for
        ' lookup by index.
        ArrayBar.ChangeItem(30, Nothing, Nothing, TypeNameList, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
    End Sub

End Class
End Namespace
