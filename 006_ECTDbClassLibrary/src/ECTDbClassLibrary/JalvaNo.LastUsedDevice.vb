' Finds which row of the "Devices" table in deviceListDataSet matches the device names stored by
' the Memorizza…/Leggi… helpers, then selects that row in the SuperGrid. It looks first for the
' stored base name, then for a later leaf row (ChildrenCount <= 0) whose built complete name
' matches. If that fails, it falls back to a leaf row and writes that row's names back through the
' Memorizza… methods. The result is a data-row index, or -1. When a row is chosen, the grid row
' whose data row carries that ID gets the selection. That match can also be narrowed by the
' multi-device ID column.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Primitives

Namespace ECTDbClassLibrary
    Partial Public Class JalvaNo
        Implements IDisposable

#Region "Constants"

#End Region

#Region "funzioni/subroutines"

        ''' <summary>
        ''' Returns a position in the Devices table, or -1. Besides the return value, it may
        ''' overwrite the stored base and complete names and move the grid's selection, active cell
        ''' and scroll position.
        ''' </summary>
        Public Function IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ByVal ListaDeviceSuperGrid As SuperGridControl) As Integer
            Dim risultato As Integer = -1
            ' Both stored names have their multi-device suffix removed, so they can be compared
            ' with plain DeviceName values. The suffix itself is read again separately further
            ' down.
            Dim lastDeviceBaseNameStr As String = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(LeggiDeviceBaseDaRegistro_WITHMultiDeviceID())
            Dim lastDeviceCompleteNameStr As String = LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId())

            ' With no stored base name the method returns -1 at once, leaving the grid and stored
            ' names untouched.
            If lastDeviceBaseNameStr = "" Then
                Return risultato
            End If

            ' No visible grid rows means -1, even if the Devices table itself has rows.
            If Me.VisibleSuperGridRows(ListaDeviceSuperGrid) = 0 Then
                Return (risultato)
            End If

            Dim deviceBaseCorrispondetoeIndex As Integer = -1

            'ALLA RICERCA DEL DEVICE BASE CORRISPONDENTE NELLA LISTA DEI DEVICE CARICATI NEL GRID
            For NumeroDiRigaDaControllare As Integer = 0 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                ' The first row with the base name wins; later rows with the same DeviceName are
                ' not considered by this loop.
                If CStr(deviceListDataSet.Tables("Devices").Rows(NumeroDiRigaDaControllare)("DeviceName")) = lastDeviceBaseNameStr Then
                    deviceBaseCorrispondetoeIndex = NumeroDiRigaDaControllare
                    Exit For
                End If
            Next

            ' The base row's index is the provisional result; it is replaced only if the searches
            ' below find a better row.
            If deviceBaseCorrispondetoeIndex > -1 Then

                'SE SONO IN QUESTO PUNTO ALLORA IL DEVICE BASE ESISTE E CONFERMO LA NUOVA DESTINAZIONE
                'DI RICERCA CHE SARA' L'INDEX "deviceBaseCorrispondetoeIndex"
                risultato = deviceBaseCorrispondetoeIndex

                'SE NON ERO SULLA CATEGORIA EQUIVALE ALLO STESSO ITEM BASE PERCHE OLTRE AL COMPLETE E BASE CI POSSONO ESSERE CATEGORIE
                'QUINDI NON E' NECESSARIO "RIFERIRE"/CORREGGERE IL CAMBIO DA "COMPLETE" A "BASE" PERCHE OLTRE AL CARICARE L'ID ME LO DEVO DIMENTICARE
                Dim deviceCompleteCorrispondetoeIndex As Integer = -1
                Dim currenttDeviceCompleteNameStr As String = ""

                ' reperimento item trovati
                If lastDeviceBaseNameStr <> lastDeviceCompleteNameStr Then
                    For i = deviceBaseCorrispondetoeIndex + 1 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                        ' Only rows after the base row are scanned. A candidate is a leaf row
                        ' whose DeviceName equals the base name. deviceCompleteCorrispondetoeIndex
                        ' ends up holding the last candidate seen before an exact match or the end
                        ' of the table.
                        If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) <= 0 AndAlso CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName")) = lastDeviceBaseNameStr Then
                            deviceCompleteCorrispondetoeIndex = i
                            currenttDeviceCompleteNameStr = CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))
                            ' Example: a row with DeviceName "A", ChildrenCount -1 and "X" in the
                            ' ElfEstNameIndevices column builds "A.X". With ChildrenCount 0 it
                            ' stays "A".
                            If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) < 0 Then ' ramo privo di sottoprodotti, devo specificare il "padre.figlio"
                                currenttDeviceCompleteNameStr += "." & CStr(deviceListDataSet.Tables("Devices").Rows(i)(Me.ElfEstNameIndevices))
                            End If

                            ' An exact match ends the search and leaves the stored names as they
                            ' were.
                            If (currenttDeviceCompleteNameStr = lastDeviceCompleteNameStr) Then
                                risultato = i
                                Exit For
                            End If
                        End If

                    Next

                    ' se non trovo niente e avevo trovato il device base allora memorizzo quello
                    If risultato = deviceBaseCorrispondetoeIndex Then
                        ' No exact match but a candidate existed: the last candidate is adopted
                        ' and its names are stored, so the next call can match it directly.
                        If deviceCompleteCorrispondetoeIndex > -1 Then
                            risultato = deviceCompleteCorrispondetoeIndex
                            MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(lastDeviceBaseNameStr)
                            MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(currenttDeviceCompleteNameStr)
                        ElseIf Me.deviceListDataSet.Tables("Devices").Rows.Count > 0 Then
                            ' se non trovo di nuovo nulla seleziono il primo ramo possibile
                            For i = deviceBaseCorrispondetoeIndex + 1 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                                ' Second fallback: the first leaf row after the base row, whatever
                                ' its name. If none exists, the result stays at the base row and
                                ' nothing is stored.
                                If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) <= 0 Then

                                    risultato = i

                                    ' The stored base name is the row's DeviceName; the complete
                                    ' name is built the same way as in the first search.
                                    Dim baseNameLocaleStr As String = CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))
                                    Dim completeNameLocaleStr As String = CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))
                                    If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) < 0 Then
                                        completeNameLocaleStr += "." & CStr(deviceListDataSet.Tables("Devices").Rows(i)(Me.ElfEstNameIndevices))
                                    End If

                                    MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(baseNameLocaleStr)
                                    MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(completeNameLocaleStr)

                                    Exit For

                                End If

                            Next
                        End If
                    End If
                End If

            ElseIf Me.deviceListDataSet.Tables("Devices").Rows.Count > 0 Then
                ' device base non trovato: seleziono il primo ramo possibile
                For i = deviceBaseCorrispondetoeIndex + 1 To deviceListDataSet.Tables("Devices").Rows.Count - 1
                    ' Here deviceBaseCorrispondetoeIndex is -1, so the scan starts at row 0 and
                    ' takes the table's first leaf row. If there is no leaf row, the result stays
                    ' -1 and the grid is left alone.
                    If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) <= 0 Then

                        risultato = i

                        Dim baseNameLocaleStr As String = CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))
                        ' As in the branch above, ELFName is appended only when the
                        ' ChildrenCount is negative.
                        Dim completeNameLocaleStr As String = CStr(deviceListDataSet.Tables("Devices").Rows(i)("DeviceName"))
                        If CInt(deviceListDataSet.Tables("Devices").Rows(i)("ChildrenCount")) < 0 Then
                            completeNameLocaleStr += "." & CStr(deviceListDataSet.Tables("Devices").Rows(i)(Me.ElfEstNameIndevices))
                        End If

                        MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(baseNameLocaleStr)
                        MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(completeNameLocaleStr)

                        Exit For

                    End If

                Next
            End If

            ' The grid is touched only when some data row was chosen.
            If risultato >= 0 Then

                ' The multi-device ID is taken from the stored complete name, read after any names
                ' written above.
                Dim lastDeviceMultiIDStr As String = ExtractMultiDeviceID(LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId())
                Dim ribadisciMultiDeviceId As Boolean = False

                ' Matching on the multi-device ID applies only when that column exists and is
                ' visible. Otherwise the first grid row whose data matches is selected.
                If ListaDeviceSuperGrid.PrimaryGrid.Columns.Contains("DeviceMultiIDColumn") Then
                    If DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Columns.Item("DeviceMultiIDColumn"), GridColumn).Visible Then
                        ribadisciMultiDeviceId = True
                    End If
                End If

                ' ora propaga la selezione sulla griglia
                For i As Integer = 0 To CType(ListaDeviceSuperGrid.PrimaryGrid.Rows, CustomCollection(Of GridElement)).Count - 1
                    ' Each grid row keeps its data-row position in DeviceIndexColumn, which is
                    ' used to fetch the data row.
                    Dim indiceDati As Integer = CInt(DirectCast(CType(ListaDeviceSuperGrid.PrimaryGrid.Rows, CustomCollection(Of GridElement)).Item(i), GridRow).Cells("DeviceIndexColumn").Value)

                    ' The comparison is between that data row's ID value and risultato, not
                    ' between indiceDati and risultato.
                    If CInt(deviceListDataSet.Tables("Devices").Rows(indiceDati)("ID")) = risultato Then

                        If ribadisciMultiDeviceId Then
                            ' The comparison ignores case. If no row with the matching ID also has
                            ' this multi-device ID, nothing is selected, but the index is still
                            ' returned.
                            If CStr(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow).Cells("DeviceMultiIDColumn").Value).ToUpper = lastDeviceMultiIDStr.ToUpper Then
                                ' non so perchè, ma se non evito lo spostamento di colonna corrente poi le celle successive perdono il selettore
                                ListaDeviceSuperGrid.PrimaryGrid.SetSelectedCells(0, 0, ListaDeviceSuperGrid.PrimaryGrid.Rows.Count, ListaDeviceSuperGrid.PrimaryGrid.Columns.Count, False)
                                ' The steps run in this order: clear every selected cell, activate
                                ' the row, select it, activate its ValueColumn cell, scroll it to
                                ' the top, activate the row again, then refresh.
                                ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                                ListaDeviceSuperGrid.PrimaryGrid.Select(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                                ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow).Cells("ValueColumn"))
                                ' This scrolls grid row i to the top of the visible area.
                                ListaDeviceSuperGrid.PrimaryGrid.FirstOnScreenRowIndex = i
                                ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                                ' ero sul primo elemento e forzo per poi riimpostarlo sull'elemento "numero i" esattametne come da configurazione
                                ListaDeviceSuperGrid.Refresh()
                                ' Only the first matching grid row is selected.
                                Exit For
                            End If
                        Else

                            ' This repeats the same selection steps as the branch above, without
                            ' the multi-device ID check.
                            ListaDeviceSuperGrid.PrimaryGrid.SetSelectedCells(0, 0, ListaDeviceSuperGrid.PrimaryGrid.Rows.Count, ListaDeviceSuperGrid.PrimaryGrid.Columns.Count, False)
                            ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                            ListaDeviceSuperGrid.PrimaryGrid.Select(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                            ListaDeviceSuperGrid.PrimaryGrid.SetActiveCell(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow).Cells("ValueColumn"))
                            ListaDeviceSuperGrid.PrimaryGrid.FirstOnScreenRowIndex = i
                            ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(DirectCast(ListaDeviceSuperGrid.PrimaryGrid.Rows(i), GridRow))
                            ' ero sul primo elemento e forzo per poi riimpostarlo sull'elemento "numero i" esattametne come da configurazione
                            ListaDeviceSuperGrid.Refresh()
                            Exit For
                        End If
                    End If
                Next
            End If

            ' The returned data index is independent of whether any grid row was actually
            ' selected.
            Return risultato
        End Function

#End Region

    End Class

End Namespace
