Imports System.Data
Imports System.Windows.Forms
Imports LandaVik
Imports GallaNor
Imports LorneDor
Imports DatabaseWriting
Imports Application

Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    Private EFImdbNET As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

    Public Sub SuperSalvaDatabase(ByVal LocalDatabaseFileName As String, ByVal LocalDataSet As DataSet)
        Dim Errore As Boolean
        Dim Nome As String = ""
        Dim Estensione As String = ""
        Dim Path As String = ""

        Call LandaVik.FileModule.Split_FileName_Into_Parts(LocalDatabaseFileName, Path, Nome, Estensione)


        ' Applica ed elimante la riga vuota aggiunta dalle griglie per l'inserimento
        Try
            ' Committing the input dataset before Copy means the copy starts with no pending row
            ' states. Deleted rows are gone from both datasets. A failure here is ignored so the
            ' save still goes ahead.
            LocalDataSet.AcceptChanges()
        Catch
        End Try

        ' Crea una copia dal dataset usato per le tabelle (ricevuto in input) per ripulirlo
        ' (Serve a mantenere quello ricevuto in input integro e usabile normalmente dall'utente)
        Dim PullitoDataSet As DataSet = LocalDataSet.Copy

        ' Eliminazione del database se esistente
        Dim CopiaPrecedente As String = ""
        If System.IO.File.Exists(LocalDatabaseFileName) Then
            Try
                ' The existing file is copied aside and removed before any writer runs. The copy is
                ' put back if the save fails. A failed delete is ignored.
                Dim CopiaTemporanea As String = System.IO.Path.GetTempFileName()
                System.IO.File.Copy(LocalDatabaseFileName, CopiaTemporanea, True)
                CopiaPrecedente = CopiaTemporanea
                System.IO.File.Delete(LocalDatabaseFileName)
            Catch
            End Try
        End If

        ' Cleanup runs on the copy only, so the caller's dataset stays as the user left it.
        Call LandaVik.DataSetUtilitiesModule.CleanUpDataset(PullitoDataSet)

        ' Accodo Filler sulle tabelle, le ripulisco dai caratteri illegali
        ' e SALVO INFINE IL DATABASE CREATO

        Try
        Select Case UCase(Estensione)
            Case "DLIX"

                ' Il salvataggio deve essere fatto con questo metodo perchè solo questo
                ' si occupa di aggiungere il FW agli eventuali database di firmware e
                ' anche della gestione della password specifica per DLUX o SDBX
                Call FileDialogHelper.DeviceXml.MyWrite_GENERAL_MACRO(EFImdbNET, PullitoDataSet, LorneNex.DatabaseTypeEnum.ECT_DB_COMPLESSO, LocalDatabaseFileName, Errore)


            Case "SDBX"
                ' Il salvataggio deve essere fatto con questo metodo perchè solo questo
                ' si occupa di aggiungere il FW agli eventuali database di firmware e
                ' anche della gestione della password specifica per DLUX o SDBX
                Call FileDialogHelper.DeviceXml.MyWrite_GENERAL_MACRO(EFImdbNET, PullitoDataSet, LorneNex.DatabaseTypeEnum.ECT_DB_CHANNEL, LocalDatabaseFileName, Errore)


            Case "PRLX"
                ' Il salvataggio deve essere fatto con questo metodo perchè solo questo
                ' si occupa di aggiungere il FW agli eventuali database di firmware e
                ' anche della gestione della password specifica per DLUX o SDBX
                Call FileDialogHelper.DeviceXml.MyWrite_GENERAL_MACRO(EFImdbNET, PullitoDataSet, LorneNex.DatabaseTypeEnum.ECT_DB_PLANT, LocalDatabaseFileName, Errore)


            Case "XML"

                Dim myTipoDb As LorneNex.DatabaseTypeEnum

                ' Definizione del tipo database

                If PullitoDataSet.Tables.Contains("Devices") Then
                    myTipoDb = LorneNex.DatabaseTypeEnum.ECT_DB_COMPLESSO
                ElseIf PullitoDataSet.Tables.Contains("Channels") Then
                    myTipoDb = LorneNex.DatabaseTypeEnum.ECT_DB_CHANNEL_XML
                ElseIf (PullitoDataSet.Tables.Contains("Asap3Contents") Or
                    PullitoDataSet.Tables.Contains("MemoryInterfaceContents") Or
                    PullitoDataSet.Tables.Contains("DisplayContents") Or
                    PullitoDataSet.Tables.Contains("CalibrationContents") Or
                    PullitoDataSet.Tables.Contains("DisplayCalibrationContents") Or
                    PullitoDataSet.Tables.Contains("FixedPage")) Then
                    myTipoDb = LorneNex.DatabaseTypeEnum.ECT_UPD_ASAP3_COMBINED
                Else
                    myTipoDb = LorneNex.DatabaseTypeEnum.DATABASE_UNKNOWN
                End If

                ' Il salvataggio deve essere fatto con questo metodo perchè solo questo
                ' si occupa di aggiungere il FW agli eventuali database di firmware e
                ' anche della gestione della password specifica per DLUX o SDBX

                Call FileDialogHelper.DeviceXml.MyWrite_GENERAL_MACRO(EFImdbNET, PullitoDataSet, myTipoDb, LocalDatabaseFileName, Errore)


            Case "WDB", "CDB"
                ' Only the text formats receive the original and modified passwords directly from
                ' this control.
                Call SalvaDatabaseTestoDaDataSet(LocalDatabaseFileName, _textDatabase, PullitoDataSet, Me.Criptok_Originale, Me.Criptok_Modificata)

        End Select
        Catch
            RipristinaCopia(LocalDatabaseFileName, CopiaPrecedente)
            Throw
        End Try

        If Errore Then
            RipristinaCopia(LocalDatabaseFileName, CopiaPrecedente)
            Throw New System.IO.IOException("Database not saved: " & LocalDatabaseFileName)
        End If

        If CopiaPrecedente <> "" Then
            Try
                System.IO.File.Delete(CopiaPrecedente)
            Catch
            End Try
        End If

    End Sub

    Private Sub RipristinaCopia(ByVal FileName As String, ByVal Copia As String)
        If Copia = "" Then Exit Sub
        System.IO.File.Copy(Copia, FileName, True)
        System.IO.File.Delete(Copia)
    End Sub


    Public Sub SalvaDatabaseTestoDaDataSet(ByVal FileName As String, ByVal Mydb As LorneDor.EFITBaseNET, ByVal MyDataSet As DataSet, ByVal Criptok_originale As String, ByVal criptok_modificata As String)

        Dim NumeroRecords As Integer
        Dim NumeroCampi As Integer
        Dim TableIndex As Integer
        Dim i As Integer

        Dim RecordsMTX(,) As String
        Dim FieldsNamesMTX() As String
        Dim FieldsTypesMTX() As Integer
        Dim FieldsSizesMTX() As Integer
        Dim TemporaneoC2 As Integer
        Dim TemporaneoC3 As Integer

        ' An empty name at index 0 means nothing is loaded, so an empty database is loaded first
        ' to give the object a state to save into.
        If Mydb.ELVENODtbGetDatabaseFileName(0) = "" Then 'il DB corrente non è stato precaricaricato
            Mydb.ELVENODtbLoad("", "")
        End If

        ' Imposto il nome del file del database
        Mydb.ELVENODtbSetDatabaseFileName(FileName, 0)

        ' Se esistono tabelle insubordinate ne elimino i riferimenti prima del salvataggio
        ' Attuale PATCH alla mancata coerenza tra tabelle e campi del database corrente e DataSet del collaudauto

        ' Pulizia database corrente tabelle non presenti nel dataset che si vuole salvare
        For TemporaneoC3 = Mydb.ELVENODtbTablesCount To 1 Step -1
            ' Table indexes in the text database are 1-based. The loop walks downward so removing
            ' an entry does not shift the indexes still to be visited.
            If MyDataSet.Tables.Contains(Mydb.ELVENODtbTableName(TemporaneoC3)) = False Then
                Mydb.ELVENODtbRemoveTable(TemporaneoC3)
            End If


            Select Case Mydb.ELVENODtbTableName(TemporaneoC3)

                ' These three tables are dropped from the text database even when the dataset has
                ' them, and the write loop below skips them as well.
                Case "ELFData", "ESTData", "ValidationResult"
                    Mydb.ELVENODtbRemoveTable(TemporaneoC3)

            End Select
        Next


        ' Se è cambiata la password la aggiorno
        If Criptok_originale <> criptok_modificata Then
            ' The password is changed only when the two values differ. The old one is passed along
            ' with the new one.
            Mydb.ELVENODtbSetNewParola(Criptok_originale, criptok_modificata)
        End If

        ReDim RecordsMTX(0, 0)
        ReDim FieldsNamesMTX(0)
        ReDim FieldsTypesMTX(0)
        ReDim FieldsSizesMTX(0)

        ' Ciclo di scorrimento delle tabelle nel descrittore
        For TemporaneoC3 = 1 To MyDataSet.Tables.Count
            ' TemporaneoC3 is 1-based, while DataSet tables are 0-based.
            TemporaneoC2 = TemporaneoC3 - 1

            'Definizione Tabella
            Dim MyTableName As String
            MyTableName = MyDataSet.Tables(TemporaneoC2).TableName
            Select Case MyTableName
                'Salto DBF
                Case "ELFData", "ESTData", "ValidationResult"

                Case Else



                    ' ReDim takes an upper bound, so the arrays get Columns.Count + 1 slots.
                    ' Fields live in 1..n and slot 0 is unused. For example, 3 columns give
                    ' indexes 0..3 with 1..3 filled.
                    ReDim FieldsNamesMTX(MyDataSet.Tables(TemporaneoC2).Columns.Count)
                    ReDim FieldsTypesMTX(MyDataSet.Tables(TemporaneoC2).Columns.Count) 'serve a definire se è carattere o numerico
                    ReDim FieldsSizesMTX(MyDataSet.Tables(TemporaneoC2).Columns.Count) 'serve a avere la lunghezza massima

                    For i = 1 To MyDataSet.Tables(TemporaneoC2).Columns.Count
                        FieldsNamesMTX(i) = MyDataSet.Tables(TemporaneoC2).Columns(i - 1).Caption
                        FieldsTypesMTX(i) = DBEFIdbTypeNumber(MyDataSet.Tables(TemporaneoC2).Columns(i - 1).DataType.ToString)
                        Select Case FieldsTypesMTX(i)
                            ' The codes are the ones listed in CaricaTipi: 1 Boolean, 2 Byte, 3
                            ' Int16, 4 Int32, 7 Double, 10 Text. Text fields always get size 255,
                            ' and other types get their default size.
                            Case 10
                                NumeroCampi = 255
                            Case Else
                                NumeroCampi = DBEFIDefaultSize(FieldsTypesMTX(i))
                        End Select
                        FieldsSizesMTX(i) = NumeroCampi
                    Next


                    NumeroCampi = MyDataSet.Tables(TemporaneoC2).Columns.Count
                    NumeroRecords = MyDataSet.Tables(TemporaneoC2).Rows.Count
                    ' The matrix is (field, record), and both are 1-based with index 0 unused. For
                    ' example, 3 columns and 5 rows give ReDim (3,5), which is 4 x 6 slots.
                    ' NumeroCampi held a field size in the loop above and is reused here as the
                    ' column count.
                    ReDim RecordsMTX(NumeroCampi, NumeroRecords)

                    If NumeroRecords > 0 Then
                        For TemporaneoC1 As Integer = 1 To MyDataSet.Tables(TemporaneoC2).Rows.Count
                            ' Estrazione matrice dati
                            For i = 1 To MyDataSet.Tables(TemporaneoC2).Columns.Count

                                Select Case FieldsTypesMTX(i)
                                    Case 1 'boolean
                                        If IsDBNull(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)) Then
                                            RecordsMTX(i, TemporaneoC1) = "0"
                                        Else
                                            ' CInt(True) is -1 and Str(-1) is "-1", so True is
                                            ' written as "-1" and False as "0". A null cell is
                                            ' also written as "0".
                                            RecordsMTX(i, TemporaneoC1) = Trim(Str(CInt(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1))))
                                        End If


                                    Case 7 'double
                                        Dim valore As String
                                        If IsDBNull(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)) Then
                                            valore = "0"
                                        Else
                                            'Gestisce la presenza eccessiva della virgola nelle stringhe estratte - Se possibile bisogna bypassare il problema
                                            valore = NUM_to_STRINGA_decimali_significativi(CDbl(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)), 10, ".")
                                            ' The formatted number goes through a comma-to-dot
                                            ' replacement before it is stored, so a culture that
                                            ' uses a comma does not change the separator in the
                                            ' file.
                                            Call SostituisciStringa(valore, ",", ".")
                                        End If
                                        RecordsMTX(i, TemporaneoC1) = valore

                                    Case 10 'testo
                                        Dim valore As String
                                        If IsDBNull(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)) Then
                                            valore = ""
                                        Else
                                            valore = MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)
                                        End If
                                        RecordsMTX(i, TemporaneoC1) = valore

                                    Case 2 To 4 ' numerici
                                        Dim valore As String
                                        If IsDBNull(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)) Then
                                            valore = "0"
                                        Else
                                            valore = MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)
                                        End If
                                        RecordsMTX(i, TemporaneoC1) = valore


                                    ' Unlike the cases above, a null cell of any other type leaves
                                    ' the matrix slot as Nothing rather than "0" or "".
                                    Case Else 'non gestito
                                        If Not IsDBNull(MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)) Then
                                            Dim obj = MyDataSet.Tables(TemporaneoC2).Rows(TemporaneoC1 - 1)(i - 1)
                                            RecordsMTX(i, TemporaneoC1) = GetWriteableValue(obj) 'serve a scrivere bitmap ecc
                                        End If

                                End Select
                            Next
                        Next TemporaneoC1

                    End If

                    ' Inserimento Tabella e dati nel dbtestuale
                    TableIndex = Mydb.ELVENODtbTableIndexByName(MyTableName, 0)
                    ' An index of 0 means the table is not in the text database yet, so it is
                    ' added and its new index is used.
                    If TableIndex = 0 Then TableIndex = Mydb.ELVENODtbAddTable(MyTableName)
                    ' The current table is set before the matrix call, which names no table of its
                    ' own.
                    Mydb.ELVENOCurrentTableIndex = TableIndex

                    Mydb.ELVENODtbTableSetRecordMatrix(FieldsNamesMTX, FieldsTypesMTX, FieldsSizesMTX, RecordsMTX, 0)

            End Select

        Next TemporaneoC3

        ' The file is saved once, after every table has been written.
        Mydb.ELVENODtbSave()

        Return

    End Sub

    ''' <summary>
    ''' ritorna una stringa dal valore presente in o. Se o = Nothing o = dbNull genera una stringa vuota.
    ''' </summary>
    ''' <param name="o"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetWriteableValue(ByVal o As Object) As String

        If o Is Nothing OrElse IsDBNull(o) Then
            Return ""
        End If

        Return o.ToString
    End Function

    ' Questa funzione non permette di salvare in modo normale se la funzione speciale è utilizzata
    Private Function IsDatabaseModified() As Boolean

        Dim LocalDatabaseFileName As String

        ' Acquisizione del nome della tabella da salvare
        Try
            LocalDatabaseFileName = Me.DatabaseFileName
        Catch ex As Exception
            Return False
        End Try


        ' With no file name there is nothing to save, so the database is not reported as modified.
        If LocalDatabaseFileName = "" Then
            Return False
        End If

        ' Il seguente pezzo di codice serve per accettare che possa avvenire il salvataggio normale
        If (Me.DtbHasChanged = False) Then Return False

        Return True

    End Function


    Public Sub AddField()
        Dim NewName As String, TabFieldName As String
        Dim CounterFieldIndex As Integer
        Dim FieldExists As Boolean
        Dim TipoData As Integer
        Dim NewField As DataColumn

        If IndiceRigaSelezionataNellaGridDelleTabelle >= 0 Then
            NewName = Interaction.InputBox("New field name", "?", "Fieldx")
            NewName = Trim(NewName)
            If NewName <> "" Then
                ' Controllo se esiste già il nome del campo
                For CounterFieldIndex = 1 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count
                    TabFieldName = MyDataSet.Tables(NomeTabellaSelezionata).Columns(CounterFieldIndex - 1).Caption
                    ' Names are compared on the column caption, trimmed and in upper case. For
                    ' example, "fieldx" is rejected when "FIELDX " exists.
                    If Trim(UCase(NewName)) = Trim(UCase(TabFieldName)) Then
                        FieldExists = True
                        Exit For
                    End If
                Next CounterFieldIndex

                If FieldExists = False Then
                    ' The control is disabled while the modal type list is open and re-enabled
                    ' after it closes.
                    Me.Enabled = False
                    ApplicationInstance.ListDialogHost.ListContainer.SetTitle("Types")
                    CaricaTipi()
                    ApplicationInstance.ListDialogHost.ListContainer.ShowDialog()
                    Me.Enabled = True
                    ' Cancelling the type list exits without adding anything. The control has
                    ' already been re-enabled.
                    If ApplicationInstance.ListDialogHost.ListContainer.SelectedIndex <= -1 Then Exit Sub 'sto annullando il tipo
                    TipoData = CInt(ApplicationInstance.ListDialogHost.ListContainer.SelectedExtraValue)
                    If TipoData = 10 Then 'Text
                        NewField = AggiungiCampo(NewName, TipoData)

                    Else 'tipo numerico
                        NewField = AggiungiCampo(NewName, TipoData)

                    End If
                    MyDataSet.Tables(NomeTabellaSelezionata).Columns.Add(NewField)
                    RidimensionaMappaColoriTabellaCorrente()
                    Me.OtherChanges = True
                Else
                    MsgBox("Field: '" & NewName & "' already exists", MsgBoxStyle.OkOnly, "!")
                End If
                ' FieldAdded is raised on both branches, including after the duplicate-name
                ' message.
                RaiseEvent FieldAdded()

            End If
        End If

    End Sub

    ''' <summary>
    ''' These codes must stay in step with the type codes handled in SalvaDatabaseTestoDaDataSet and
    ''' in AggiungiCampo. Codes 5, 6, 8 and 9 are not offered.
    ''' </summary>
    Public Sub CaricaTipi()

        ApplicationInstance.ListDialogHost.ListContainer.ClearList()

        'Metodo per scriverli direttamente
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Boolean", 1)
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Byte", 2)
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Int16", 3)
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Int32", 4)
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Double", 7)
        ApplicationInstance.ListDialogHost.ListContainer.AddItem("Text", 10)

    End Sub


    Public Function AggiungiCampo(ByVal NameV As String, ByVal TypeV As Integer) As DataColumn
        Dim FieldType As Type
        Dim Campo As DataColumn

        ' If Type.GetType cannot resolve the name it returns Nothing, and the DataColumn
        ' constructor then throws.
        FieldType = System.Type.GetType(DBMsTypeName(TypeV))
        Campo = New DataColumn(NameV, FieldType)
        Campo.Caption = NameV

        ' Each type gets a default, so new rows start as False, "" or 0 instead of DBNull. The 0
        ' is converted to the column's numeric type.
        Select Case TypeV
            Case 1 'BOOLEAN
                Campo.DefaultValue = False

            Case 10 'TEXT
                Campo.DefaultValue = ""
            Case Else
                Campo.DefaultValue = 0

        End Select

        Return Campo

    End Function


    Public Function TabellaValida() As Boolean

        If Attivo = False Then
            Return False
        End If

        If IndiceRigaSelezionataNellaGridDelleTabelle < 0 Then
            Return False
        End If

        If Not ELVENODtbTableExists(NomeTabellaSelezionata) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Permette all'utente di inserire un certo numero di record.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EFIdtbTableAddRecord()
        Dim Numero_di_records As Integer
        Dim Numero_Di_Records_String As String
        Dim Counter As Integer
        Dim NewRow As DataRow

        If Not TabellaValida() Then
            Exit Sub
        End If

        Do
            Numero_Di_Records_String = Interaction.InputBox("Number of records (1-1000) ?", "?", "1")

            ' An empty answer, which is also what Cancel returns, leaves without adding records.
            If Numero_Di_Records_String = "" Then
                Exit Sub
            End If

            If IsNumeric(Numero_Di_Records_String) Then
                Numero_di_records = Val(Numero_Di_Records_String)
                ' The round trip through Val and Str accepts only plain digits. For example, "1.0"
                ' gives Val 1 and Str " 1", which trims to "1" and does not match, so the box is
                ' shown again. The same happens for " 5" or "+3". Together with the 1 to 1000
                ' range this is the only way out of the loop other than an empty answer.
                If Trim(Str(Numero_di_records)) = Numero_Di_Records_String AndAlso (Numero_di_records > 0 AndAlso Numero_di_records <= 1000) Then
                    Exit Do
                End If
            End If
        Loop

        For Counter = 1 To Numero_di_records
            ' Each row is added on its own, so a row that fails is skipped silently and the rest
            ' are still added.
            Try
                NewRow = MyDataSet.Tables(NomeTabellaSelezionata).NewRow()
                MyDataSet.Tables(NomeTabellaSelezionata).Rows.Add(NewRow)
                Me.OtherChanges = True
            Catch ex As Exception

            End Try
        Next Counter

        RidimensionaMappaColoriTabellaCorrente()

        ' Setting this flag makes the next RowValidated resize the color map and raise
        ' TableRowValidated.
        UserModifyingRowFlag = True


        RaiseEvent RecordAdded()
    End Sub

    ''' <summary>
    ''' Permette all'utente la rimozione di uno o più record selezionati nella griglia.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ELVENODtbTableRemoveRecord()
        Dim risposta As MsgBoxResult


        If Not TabellaValida() Then
            Exit Sub
        End If

        ' Only whole selected rows count here. Selected cells alone give "No selected record."
        If MyDataGrid.SelectedRows.Count = 0 Then
            MsgBox("No selected record.", MsgBoxStyle.OkOnly, "!")
            Exit Sub
        End If

        risposta = MsgBox("Do you want to remove the selected records ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
        If risposta = MsgBoxResult.No Then Exit Sub
        Dim RigheDaRimuovere As New System.Collections.Generic.List(Of DataRow)
        For Each item As DataGridViewRow In MyDataGrid.SelectedRows
            Dim Vista As DataRowView = TryCast(item.DataBoundItem, DataRowView)
            If Vista IsNot Nothing Then RigheDaRimuovere.Add(Vista.Row)
        Next
        For Each Riga As DataRow In RigheDaRimuovere
            Try
                MyDataSet.Tables(NomeTabellaSelezionata).Rows.Remove(Riga)
                Me.OtherChanges = True
            Catch ex As Exception
            End Try
        Next

        RidimensionaMappaColoriTabellaCorrente()

        RaiseEvent RecordRemoved()

    End Sub

    ''' <summary>
    ''' Permette all'utente la rimozione di un campo dalla tabella
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ELVENODtbTableRemoveField()
        Dim risposta As MsgBoxResult


        If TabellaValida() = False Then Exit Sub

        ' -1 means no column is selected. The grid column index is then used directly as the
        ' DataTable column index, so the grid must show the table's columns in the same order.
        If SelectedColumn = -1 Or MyDataGrid.Columns.Count - 1 < SelectedColumn Then Exit Sub

        ' Non si può rimuovere l'unica colonna
        If MyDataGrid.Columns.Count = 1 Then
            MsgBox("Can't remove all fields.", MsgBoxStyle.OkOnly, "!")
            Exit Sub
        End If

        risposta = MsgBox("Do you want to remove the field: '" & MyDataGrid.Columns(SelectedColumn).HeaderText & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
        If risposta = MsgBoxResult.No Then Exit Sub

        ' Rimozione della colonna selezionata tramite il suo numero d'ordine
        MyDataSet.Tables(NomeTabellaSelezionata).Columns.RemoveAt(SelectedColumn)
        Me.OtherChanges = True
        RidimensionaMappaColoriTabellaCorrente()
        RaiseEvent FieldRemoved()
    End Sub

    ''' <summary>
    ''' Permette la modifica del nome del campo selezionato
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ELVENODtbRenameField()
        Dim NewName As String
        Dim CurrentName As String

        If TabellaValida() = False Then Exit Sub
        ' Il campo relativo alla colonna selezionata deve esistere
        If SelectedColumn = -1 Or MyDataGrid.Columns.Count - 1 < SelectedColumn Then Exit Sub
        ' The lookup uses the bound column name, not the header text. The two can differ.
        CurrentName = MyDataGrid.Columns(SelectedColumn).DataPropertyName

        NewName = Interaction.InputBox("Field's new name (" & CurrentName & ")", "?", CurrentName)
        ' An empty answer, or Cancel, keeps the current name. A name already used by another
        ' column makes the ColumnName setter throw.
        If NewName = "" Then Exit Sub

        'Rinomino il campo
        Try
            MyDataSet.Tables(NomeTabellaSelezionata).Columns(CurrentName).ColumnName = NewName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "!")
            Exit Sub
        End Try
        ' The caption is kept equal to the name, because AddField checks for duplicates on the
        ' caption.
        MyDataSet.Tables(NomeTabellaSelezionata).Columns(NewName).Caption = NewName
        RidimensionaMappaColoriTabellaCorrente()

        ' Send the event
        RaiseEvent FieldRenamed()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Permette all'utente di rinominare la tabella corrente.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ELVENODtbRenameTable()
        Dim CurrentName As String
        Dim NewName As String

        If TabellaValida() = False Then Exit Sub

        CurrentName = NomeTabellaSelezionata

        NewName = Interaction.InputBox("Table's new name (" & CurrentName & ")", "?", CurrentName)
        If NewName = "" Then Exit Sub

        MyDataSet.Tables(NomeTabellaSelezionata).TableName = NewName

        ' Send the event
        RaiseEvent TableRenamed()

    End Sub


    Private Sub StoreCurrentCellPosition(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MyDataGrid.CellEnter

        IndiceRecordCorrenteBase0 = e.RowIndex
        IndiceFieldCorrenteBase0 = e.ColumnIndex
        Exit Sub

    End Sub


    Public Sub ChangeParolaCode()
        Dim OldPxss As String
        Dim NewPxss As String
        Dim AbortAction As Boolean

        ' The current password is asked for only when one is set. With an empty original, any user
        ' can set a new one.
        If Criptok_Originale <> "" Then
            OldPxss = InputContext.InputBoxPW("Current Password:", "?", "", AbortAction, False, True)
            If AbortAction Then
                ' Operation aborted
                Exit Sub
            Else
                If OldPxss <> Criptok_Originale Then
                    MsgBox("Wrong Password ", MsgBoxStyle.OkOnly, "!")
                    Exit Sub
                End If
            End If
        End If
        NewPxss = InputContext.InputBoxPW("New Password:", "?", "", AbortAction, False, True)
        If Not AbortAction Then
            If MsgBox("Password for database '" & Me.DatabaseFileName & "' has changed." + vbNewLine + "Do you want to save the database to confirm the change?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                ' This must be set before the save, because the WDB/CDB path calls
                ' ELVENODtbSetNewParola only when the original and modified passwords differ.
                Criptok_Modificata = NewPxss

                ' Nel caso della password si aggiorna subito il database
                SuperSalvaDatabase(DatabaseFileName, MyDataSet)
                ' Aggiorno la condizione della gestione della tempistica del DB
                SalvaDatabase_Completamento(DatabaseFileName)
            Else
                ' Resetting to the original makes the two values equal again, so a later save does
                ' not change the password.
                Criptok_Modificata = Criptok_Originale
                MsgBox("Password change has been canceled", MsgBoxStyle.OkOnly, "!")
            End If
        End If

    End Sub

    Public Sub ELVENODtbRemoveTable()
        Dim risposta As MsgBoxResult


        If TabellaValida() = False Then Exit Sub


        ' At least one table must remain in the dataset.
        If MyDataSet.Tables.Count = 1 Then
            MsgBox("Can't remove all tables", MsgBoxStyle.OkOnly, "!")
            Exit Sub
        End If

        risposta = MsgBox("Do you want to remove table: '" & NomeTabellaSelezionata & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
        If risposta = MsgBoxResult.No Then Exit Sub

        MyDataSet.Tables.Remove(NomeTabellaSelezionata)
        Me.OtherChanges = True
        RaiseEvent TableRemoved()
    End Sub

    Private Sub MyDataGrid_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MyDataGrid.RowValidated
        ' This runs only after an add or delete has set the flag. The flag is cleared before the
        ' event is raised.
        If UserModifyingRowFlag Then

            ' The grid position is saved before and restored after the event, so a handler that
            ' moves the grid does not lose the user's place.
            MemoPosizione(MyDataGrid)

            UserModifyingRowFlag = False

            RidimensionaMappaColoriTabellaCorrente()
            Me.OtherChanges = True

            RaiseEvent TableRowValidated()
            RestorePosizione(MyDataGrid)
        End If
    End Sub

    Public Sub RidimensionaMappaColoriTabellaCorrente()
        ' Ridimensiona la mappa dei colori aggiungendo il colore per
        ' le aggiunte avvenute all'interno della tabella
        Try
            ' ColoriLoc is sized (column, row), both 0-based. For example, 3 columns and 5 rows
            ' give (2,4). If the table is not found, the exception is swallowed and the previous
            ' map stays.
            ReDim ColoriLoc(MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1, MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count - 1)
        Catch
        End Try
    End Sub

    Public Sub AddTable()

        Dim NewName As String
        Dim NewTable As String
        Dim TabellaEsistente As Boolean
        Dim NewRecord As DataRow

        NewName = Interaction.InputBox("New table name", "?", "Tablex")
        NewName = Trim(NewName)
        If NewName <> "" Then

            ' Controlla esistenza tabella
            For Each RiferimentoTABELLA As DataTable In MyDataSet.Tables
                NewTable = RiferimentoTABELLA.TableName
                ' The existing-name check is trimmed and case-insensitive. For example, "tablex"
                ' matches "TABLEX".
                If Trim(UCase(NewName)) = Trim(UCase(NewTable)) Then
                    TabellaEsistente = True
                    Exit For
                End If
            Next RiferimentoTABELLA
            If TabellaEsistente = False Then
                ' Aggiunge la tabella
                MyDataSet.Tables.Add(NewName)
                ' A new table starts with one Int32 field (code 4) named Field1 and one row set to
                ' 0, so it never starts empty.
                MyDataSet.Tables(NewName).Columns.Add(AggiungiCampo("Field1", 4))
                NewRecord = MyDataSet.Tables(NewName).NewRow
                NewRecord.Item(0) = 0
                MyDataSet.Tables(NewName).Rows.Add(NewRecord)
                'tolgo la riga di riempimento oppure
                Call AddFillerToTable(MyDataSet.Tables(NewName))

                'event
                RaiseEvent TableAdded()
            Else
                MsgBox("Table: '" & NewName & "' already exists", MsgBoxStyle.OkOnly, "!")
            End If
        End If

    End Sub

    Private Sub OnUserRowEdited(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles MyDataGrid.UserDeletedRow
        UserModifyingRowFlag = True
    End Sub

    ''' <summary>
    ''' The grid's own row delete is always cancelled. Records are removed through the dataset, as
    ''' ELVENODtbTableRemoveRecord does.
    ''' </summary>
    Private Sub MyDataGrid_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles MyDataGrid.UserDeletingRow
        'memorizzo la cancellazione
        e.Cancel = True  'lascio che sia dbset a cancellare il record
    End Sub

    Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyDataGrid.KeyDown

        CopiaIncolla(MyDataGrid, e)

    End Sub

    Public Function NomeTabellaPulito(ByVal NomeTabella As String) As String
        Dim NomeNoSpazi As String

        NomeNoSpazi = NomeTabella
        ' Every " ?" and " !" sequence is removed. For example, "Devices ?" becomes "Devices".
        Call SostituisciStringa(NomeNoSpazi, " ?", "")
        Call SostituisciStringa(NomeNoSpazi, " !", "")
        Return NomeNoSpazi

    End Function

    Private Sub OnControlRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        FileDialogHelper.DeviceXml.Dispose()
    End Sub

End Class
End Namespace
