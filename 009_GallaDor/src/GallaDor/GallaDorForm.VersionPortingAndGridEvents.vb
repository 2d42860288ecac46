' Exports the open database to the older 4.10 and 4.11 layouts, and handles events from the table
' grid and the table list. Each export first runs its refusal checks, then asks for a path, works
' on a copy of MyDataSet so the open data is not changed, and cleans the copy. It then rewrites
' the version fields, reshapes tables as needed and saves. The grid and list handlers mostly
' re-raise the control's own events, and each raises Generale_Clickka after its specific event. A
' finished cell edit is written back only when its value differs from _lastCellValue.
Imports ECTDbClassLibrary.CommonModuleDbClass
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.SCUtilitiesModule
Imports IxneLor
Imports LorneDor.CommonTextModule
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar.SuperGrid

Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

#Region "Cose sue"

    ' Colori

#End Region

    ''' <summary>
    ''' (12.08.10)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Porta11o12a10()
        ' The refusal checks run before the save dialog, so the user is never asked for a path for
        ' a file that cannot be produced.
        If DatabaseContieneRiferimentiALineaK() = True Then
            MsgBox("Can't export to version 4.10 because the device uses K Line.")
            Exit Sub
        End If

        ' Only the 4.10 export checks for shared axes; Porta12a11 does not.
        If DatabaseContieneAssiCondivisi() = True Then
            MsgBox("Can't export to version 4.10 because the device uses shared axes.")
            Exit Sub
        End If

        'Salvataggio
        Dim PathName As String = DatabaseFileName
        ' PathName starts as the current DatabaseFileName and is the path handed to
        ' SuperSalvaDatabase; nothing is written when the dialog call returns False.
        If SaveDialogMacro(PathName) Then

            ' DataSet.Copy copies both schema and rows, so every removal and rewrite below touches
            ' only the exported copy.
            Dim MyFinalDatabase As DataSet = MyDataSet.Copy
            ' Puliamo il database
            CleanUpDataset(MyFinalDatabase)

            ' Riduco il valore di version
            If MyFinalDatabase.Tables.Contains("Version") Then
                ' Only row 0 is rewritten, and the values are stored as strings: Minor becomes
                ' "10", Build and Revision both become "999".
                MyFinalDatabase.Tables("Version").Rows(0).Item("Minor") = "10"
                MyFinalDatabase.Tables("Version").Rows(0).Item("Build") = "999"
                MyFinalDatabase.Tables("Version").Rows(0).Item("Revision") = "999"
            End If

            ' Rimuovo le CalibrationSharedAxes
            If MyFinalDatabase.Tables.Contains("CalibrationSharedAxes") Then
                MyFinalDatabase.Tables.Remove("CalibrationSharedAxes")
            End If


            If MyFinalDatabase.Tables.Contains("ValidationResult") Then
                If MyFinalDatabase.Tables("ValidationResult").Columns.Contains("CalibrationSharedAxesValidationResult") Then
                    MyFinalDatabase.Tables("ValidationResult").Columns.Remove("CalibrationSharedAxesValidationResult")
                End If
            End If

            ' CalibrationCurves
            ' Devo adesso eliminare tutte le righe aventi type > 60 (nella 10 non ci sono multiple)
            If MyFinalDatabase.Tables.Contains("CalibrationCurves") Then
                ' Calling Delete while For Each walks the Rows collection would break the
                ' enumeration. Each hit is therefore followed by AcceptChanges, which physically
                ' removes the row, and the scan restarts from the top. The Do loop ends after a
                ' pass that finds nothing to delete. Example with Types 10, 61, 75: pass one
                ' removes 61, pass two removes 75, and pass three finds nothing and stops.
                Dim EliminatedOne As Boolean
                Do
                    EliminatedOne = False
                    For Each riga As DataRow In MyFinalDatabase.Tables("CalibrationCurves").Rows
                        ' A Type of DBNull or a non-numeric Type makes CType throw here.
                        If CType(riga("Type"), Integer) > 60 Then
                            ' Cancello la riga
                            riga.Delete()

                            MyFinalDatabase.Tables("CalibrationCurves").AcceptChanges()

                            EliminatedOne = True
                            Exit For
                        End If
                    Next
                Loop While EliminatedOne = True
            End If

            ' CalibrationMaps
            ' Devo adesso eliminare tutte le righe aventi type > 60 (nella 10 non ci sono multiple)
            If MyFinalDatabase.Tables.Contains("CalibrationMaps") Then
                ' Uses the same delete, AcceptChanges and restart pattern as CalibrationCurves.
                ' Every row with Type above 60 ends up removed.
                Dim EliminatedOne As Boolean
                Do
                    EliminatedOne = False
                    For Each riga As DataRow In MyFinalDatabase.Tables("CalibrationMaps").Rows
                        If CType(riga("Type"), Integer) > 60 Then
                            ' Aggiusto il valore
                            riga("Type") = CType(riga("Type"), Integer) - 60
                            ' Cancello la riga
                            riga.Delete()

                            MyFinalDatabase.Tables("CalibrationMaps").AcceptChanges()

                            EliminatedOne = True
                            Exit For
                        End If
                    Next
                Loop While EliminatedOne = True
            End If

            ' Channels
            If MyFinalDatabase.Tables.Contains("Channels") Then

                ' The presence of G1 alone decides whether all four columns G1, O1, G2 and O2 are
                ' added.
                If Not MyFinalDatabase.Tables("Channels").Columns.Contains("G1") Then
                    Dim DataColumn As DataColumn = AggiungiCampo("G1", LandaVik.dbELVENODbTypeNumber.Double)
                    MyFinalDatabase.Tables("Channels").Columns.Add(DataColumn)
                    DataColumn = AggiungiCampo("O1", LandaVik.dbELVENODbTypeNumber.Double)
                    MyFinalDatabase.Tables("Channels").Columns.Add(DataColumn)
                    DataColumn = AggiungiCampo("G2", LandaVik.dbELVENODbTypeNumber.Double)
                    MyFinalDatabase.Tables("Channels").Columns.Add(DataColumn)
                    DataColumn = AggiungiCampo("O2", LandaVik.dbELVENODbTypeNumber.Double)
                    MyFinalDatabase.Tables("Channels").Columns.Add(DataColumn)
                End If

                ' Each channel starts from zero gains and offsets. GetScalingParameters leaves its
                ' ByRef outputs unchanged when it finds no single matching scaling, so such a
                ' channel is exported with 0, 0, 0, 0.
                For Each riga As DataRow In MyFinalDatabase.Tables("Channels").Rows
                    Dim g1, g2, o1, o2 As Double
                    g1 = 0
                    g2 = 0
                    o1 = 0
                    o2 = 0
                    GetScalingParameters(riga, "Channel_ScalingID", g1, o1, g2, o2)
                    riga("G1") = g1
                    riga("O1") = o1
                    riga("G2") = g2
                    riga("O2") = o2
                Next
            End If

            ' Rebuilds CalibrationGroups from Groups in the copy, right before saving, so the
            ' saved file carries the per-type group table.
            RicostruisciCalibrationGroupsPerRetroCompatibility(MyFinalDatabase)

            SuperSalvaDatabase(PathName, MyFinalDatabase)
        End If

    End Sub

    ''' <summary>
    ''' The 4.11 export applies only the K Line check and the version rewrite (Minor "11"); it makes
    ''' no structural change to the tables.
    ''' </summary>
    Public Sub Porta12a11()
        If DatabaseContieneRiferimentiALineaK() = True Then
            MsgBox("Can't export to version 4.11 because the device uses K Line.")
            Exit Sub
        End If

        'Salvataggio
        Dim PathName As String = DatabaseFileName
        If SaveDialogMacro(PathName) Then

            Dim MyFinalDatabase As DataSet = MyDataSet.Copy
            ' Puliamo il database
            CleanUpDataset(MyFinalDatabase)

            ' Riduco il valore di version
            If MyFinalDatabase.Tables.Contains("Version") Then
                MyFinalDatabase.Tables("Version").Rows(0).Item("Minor") = "11"
                MyFinalDatabase.Tables("Version").Rows(0).Item("Build") = "999"
                MyFinalDatabase.Tables("Version").Rows(0).Item("Revision") = "999"
            End If

            SuperSalvaDatabase(PathName, MyFinalDatabase)
        End If

    End Sub

    ''' <summary>
    ''' Returns True and fills g1, o1, g2 and o2 from one of two sources. If the row's table has the
    ''' scalingid column, the values come from the CalibrationScalings row with that ID. Otherwise
    ''' they come from G1, O1, G2 and O2 columns on the row itself, when all four exist. On False
    ''' the ByRef arguments keep whatever the caller passed in.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRow, scalingid As String, ByRef g1 As Double,
                               ByRef o1 As Double,
                               ByRef g2 As Double,
                               ByRef o2 As Double) As Boolean

        If riga.Table.Columns.Contains(scalingid) Then

            Dim CalibrationScalingRow As DataRow()

            ' This path needs a CalibrationScalings table in the same DataSet. The ID is compared
            ' as a quoted string in a DataTable.Select filter.
            CalibrationScalingRow = riga.Table.DataSet.Tables("CalibrationScalings").Select("ID = '" & CType(riga(scalingid), String) & "'")
            ' Only exactly one match counts. Zero or duplicate IDs both return False without
            ' touching the outputs.
            If CalibrationScalingRow.Length = 1 Then
                g1 = CType(CalibrationScalingRow(0).Item("G1"), Double)
                o1 = CType(CalibrationScalingRow(0).Item("O1"), Double)
                g2 = CType(CalibrationScalingRow(0).Item("G2"), Double)
                o2 = CType(CalibrationScalingRow(0).Item("O2"), Double)

                Return True
            Else
                Return False
            End If
        ElseIf riga.Table.Columns.Contains("G1") And riga.Table.Columns.Contains("O1") And
                riga.Table.Columns.Contains("G2") And riga.Table.Columns.Contains("O2") Then
            ' This fallback converts each column with CType, so a DBNull in any of the four
            ' columns throws rather than returning False.
            g1 = CType(riga.Item("G1"), Double)
            o1 = CType(riga.Item("O1"), Double)
            g2 = CType(riga.Item("G2"), Double)
            o2 = CType(riga.Item("O2"), Double)

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Ricostruisce la tabella CalibrationGroups a partire da Groups, una copia per ogni CalibrationType
    ''' </summary>
    ''' <param name="datasetto"></param>
    Public Sub RicostruisciCalibrationGroupsPerRetroCompatibility(datasetto As DataSet)
        ' Runs only when Groups exists. It also reads CalibrationTypes, which must then exist as
        ' well.
        If datasetto.Tables.Contains("Groups") Then
            If Not datasetto.Tables.Contains("CalibrationGroups") Then
                Dim NuovaTabella As DataTable = datasetto.Tables.Add("CalibrationGroups")
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
                NuovaTabella.Columns.Add(CommonModuleAC.AggiungiCampo("Visible", 1, Nothing))
            End If

            ' Clearing first makes repeated calls rebuild the table rather than append duplicates.
            datasetto.Tables("CalibrationGroups").Rows.Clear()

            ' The result is a cross product of types and groups. With 3 calibration types and 4
            ' groups, 12 rows are added, and copies of one group differ only in CalibrationTypeID.
            For Each RigaTipo As DataRow In datasetto.Tables("CalibrationTypes").Rows
                Dim IdTipo As String = CType(RigaTipo("ID"), String)
                For Each RigaGruppo As DataRow In datasetto.Tables("Groups").Rows
                    Dim NuovaRiga As DataRow = datasetto.Tables("CalibrationGroups").NewRow
                    For Each Colonna As DataColumn In RigaGruppo.Table.Columns
                        ' Columns are matched by name. A Groups column with no counterpart in
                        ' CalibrationGroups is not copied and only goes to SuperDebugPrint.
                        If datasetto.Tables("CalibrationGroups").Columns.Contains(Colonna.ColumnName) Then
                            NuovaRiga(Colonna.ColumnName) = RigaGruppo(Colonna.ColumnName)
                        Else
                            SuperDebugPrint(Colonna.ColumnName)
                        End If
                    Next
                    ' This is set after the column copy, so it overrides any CalibrationTypeID
                    ' value copied from Groups.
                    NuovaRiga("CalibrationTypeID") = IdTipo
                    datasetto.Tables("CalibrationGroups").Rows.Add(NuovaRiga)
                Next
            Next

            ' AcceptChanges on the whole DataSet marks every row in every table as unchanged, not
            ' just the rebuilt table.
            datasetto.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Funzione che restituisce il valore rinormalizzato per il like
    ''' </summary>
    ''' <param name="stringa"></param>
    ''' <returns></returns>
    Public Function RegolarizzaPerLike(stringa As String) As String
        ' In a DataTable filter LIKE pattern, "[" opens a bracketed literal, so "[[]" matches a
        ' literal "[". For example, "A[1]" becomes "A[[]1]". Other characters, including "]", "*"
        ' and "%", pass through unchanged.
        Return Replace(stringa, "[", "[[]")
    End Function


    ''' <summary>
    ''' changes the font
    ''' </summary>
    ''' <param name="fonte"></param>
    Public Sub UpdateFont(fonte As Drawing.Font)
        Dim cScaleFactor As Double
        Using g As Drawing.Graphics = Me.CreateGraphics
            ' 96 DPI is the Windows base scale. At 144 DPI the factor is 1.5.
            cScaleFactor = g.DpiX / 96
        End Using
        ' CInt rounds half to even: at 120 DPI, 18 × 1.25 = 22.5 gives 22; at 144 DPI the result
        ' is 27.
        Dim MaxDimY As Integer = CInt(18 * cScaleFactor)
        IxneLor.FormAndControlModule.ChangeFont(Me, fonte, MaxDimY)
    End Sub

    ''' <summary>
    ''' Shows the error and cancels the edit, so the cell reverts instead of keeping a value the
    ''' bound column rejected.
    ''' </summary>
    Private Sub OnMyDataGridDataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles MyDataGrid.DataError
        MsgBox(e.Exception.Message, MsgBoxStyle.Critical, "!")
        MyDataGrid.CancelEdit()
    End Sub

    ''' <summary>
    ''' This handler is bound to CellEndEdit, so the check runs once when editing finishes, not on
    ''' every value change.
    ''' </summary>
    Private Sub OnMyDataGridCellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles MyDataGrid.CellEndEdit
        VerificaModificaCella(e.RowIndex, e.ColumnIndex)
    End Sub

    Private Sub VerificaModificaCella(Riga As Integer, Colonna As Integer)
        SuperDebugPrint("VerificaModificaCella")
        Dim Orig As String

        Try
            ' A value that cannot be cast to String, such as DBNull, is caught and treated as "".
            ' This lets an empty cell still be compared with _lastCellValue.
            Orig = CType(MyDataGrid.Rows(Riga).Cells(Colonna).Value, String)
        Catch
            Orig = ""
        End Try
        ' An unchanged value does nothing. A changed one sets OtherChanges and writes the cell
        ' back to the database.
        If Orig <> _lastCellValue Then
            OtherChanges = True
            ' ScriviDaEditADtb is bracketed by MemoPosizione and RestorePosizione on MyDataGrid,
            ' so keep the three calls together and in this order.
            MemoPosizione(MyDataGrid)
            ScriviDaEditADtb(Riga, Colonna)
            RestorePosizione(MyDataGrid)
        End If
    End Sub

    ''' <summary>
    ''' Each grid mouse handler raises its specific event first and Generale_Clickka second, so
    ''' listeners of the specific event run before the general one.
    ''' </summary>
    Private Sub OnTabellaCellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles MyDataGrid.CellMouseClick
        RaiseEvent Tabella_CellMouseClickka(e)
        RaiseEvent Generale_Clickka()
    End Sub


    Private Sub OnTabellaColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles MyDataGrid.ColumnHeaderMouseClick
        RaiseEvent Tabella_ColumnHeaderMouseClickka(e)
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub OnTabellaRowHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles MyDataGrid.RowHeaderMouseClick
        RaiseEvent Tabella_RowHeaderMouseClickka(e)
        RaiseEvent Generale_Clickka()
    End Sub

    ''' <summary>
    ''' Evento di click della toolstrip che crea il file di database di simboli
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnExportToSymbolDatabaseClick(sender As Object, e As EventArgs) Handles ExportToSymbolDatabaseToolStripMenuItem.Click
        ExportToSymbolDatabaseCode()
    End Sub

    Private Sub OnOpenDatabaseClick(sender As Object, e As EventArgs) Handles databasemenu.Click
        ' Each click builds a new MRU with a limit of 10, the product name and OpenDatabase, and
        ' replaces whatever MruList held before.
        MruList = New GallaNor.MRU(My.Application.Info.ProductName, OpenDatabase, 10)
    End Sub

    Private Sub OnListaTabelleSelectionChanged(sender As Object, e As GridEventArgs) Handles LIstaTabelle.SelectionChanged
        ' While the list is disabled, selection changes raise no events and load nothing.
        If LIstaTabelle.Enabled Then
            If LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
                ' Only the first selected row is used, even if several are selected.
                Dim IndiceRigaSelezionata As Integer = CType(LIstaTabelle.PrimaryGrid.GetSelectedRows()(0), GridRow).RowIndex

                ' The guard skips the reload when the selected index equals
                ' IndiceRigaSelezionataNellaGridDelleTabelle. The cell is activated and the click
                ' events are raised before RefreshSelectedTableGrid, and TableLoaded comes last,
                ' so its listeners see the refreshed grid.
                If IndiceRigaSelezionata >= 0 And IndiceRigaSelezionata <> IndiceRigaSelezionataNellaGridDelleTabelle Then
                    CType(LIstaTabelle.PrimaryGrid.Rows(IndiceRigaSelezionata), GridRow).Cells(0).SetActive()
                    RaiseEvent ListaTabelle_Clickka()
                    RaiseEvent Generale_Clickka()
                    RefreshSelectedTableGrid(False, True)
                    RaiseEvent TableLoaded()
                End If
            End If
        End If
    End Sub

    Private Sub OnListaTabelleClick(sender As Object, e As EventArgs) Handles LIstaTabelle.Click
        If LIstaTabelle.Enabled Then
            RaiseEvent ListaTabelle_Clickka()
            RaiseEvent Generale_Clickka()
        End If
    End Sub

    ''' <summary>
    ''' This handler is wired to MouseDown, so ListaTabelle_MouseClickka fires on button press,
    ''' before Click.
    ''' </summary>
    Private Sub OnListaTabelleMouseClick(sender As Object, e As MouseEventArgs) Handles LIstaTabelle.MouseDown
        If LIstaTabelle.Enabled Then
            RaiseEvent ListaTabelle_MouseClickka(e)
            RaiseEvent Generale_Clickka()
        End If
    End Sub

    Private Sub OnSuperGridCellValueChanged(sender As Object, e As GridCellValueChangedEventArgs) Handles LIstaTabelle.CellValueChanged
        Dim MyRow As GridRow = CType(LIstaTabelle.PrimaryGrid.Rows(e.GridCell.RowIndex), GridRow)
        ' Only edits to Schema or Content recolor the row. Exists unchecked gives gray. Exists
        ' checked with Schema or Content unchecked gives red. All three checked restores the
        ' default. For example, Exists = True, Schema = True, Content = False gives red.
        If e.GridCell.GridColumn.Name = "Schema" Or e.GridCell.GridColumn.Name = "Content" Then
            Dim Exist As Boolean = CType(MyRow.Cells("Exists").Value, Boolean)
            Dim Schema As Boolean = CType(MyRow.Cells("Schema").Value, Boolean)
            Dim Content As Boolean = CType(MyRow.Cells("Content").Value, Boolean)


            If Exist Then
                If Schema = False Or Content = False Then
                    ' Both gradient colors are set so the background is solid. The comparison
                    ' avoids reassigning a color the row already has.
                    If MyRow.CellStyles.Default.Background.Color1 <> RedColor Then
                        MyRow.CellStyles.Default.Background.Color1 = RedColor
                        MyRow.CellStyles.Default.Background.Color2 = RedColor
                    End If
                Else
                    If MyRow.CellStyles.Default.Background.Color1 <> DefaultCellBackColor Then
                        MyRow.CellStyles.Default.Background.Color1 = DefaultCellBackColor
                        MyRow.CellStyles.Default.Background.Color2 = DefaultCellBackColor
                    End If
                End If
            Else
                If MyRow.CellStyles.Default.Background.Color1 <> GrayColor Then
                    MyRow.CellStyles.Default.Background.Color1 = GrayColor
                    MyRow.CellStyles.Default.Background.Color2 = GrayColor
                End If
            End If
        End If

    End Sub

    Private Sub OnListaTabelleScroll(sender As Object, e As GridScrollEventArgs) Handles LIstaTabelle.Scroll
        RaiseEvent ListaTabelle_Scrolla(sender, e)
    End Sub

    ''' <summary>
    ''' Clicks on RICERCATO_Testo are handled here and do nothing.
    ''' </summary>
    Private Sub OnIgnoredEvent(sender As Object, e As EventArgs) Handles RICERCATO_Testo.Click
    End Sub

#Region " Managed Dispose method "

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' _components is disposed only on an explicit dispose. MyBase.Dispose sits in Finally
            ' so it still runs if that call throws.
            If disposing Then
                If Not (_components Is Nothing) Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

End Class
End Namespace
