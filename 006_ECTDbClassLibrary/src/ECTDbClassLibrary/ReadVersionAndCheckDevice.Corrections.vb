' Brings a device DataSet loaded from an older or unsigned file up to the current table layout.
' Most routines first compare _device.FileVers with a fixed ECTVersion, some also check
' SignatureIsOk, and then add, remove or retype columns and tables in _device.DeviceDataSet. Most
' changes set LogicallyDeclaredChangeFlag, raise ModificaInizialeStruttura or
' ModificaInizialeContenuto, and append a line to the matching _string log, so the loaded data can
' be told apart from what was stored. The Boolean functions return True when they changed
' something. Each step first checks whether its column or table is already there, so running a
' routine a second time changes nothing.
Imports LandaVik.ProgressModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.VersionModule

Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice
#Region " Campi "

#End Region 'Campi

#Region "Correzioni"


    'corregge il campo IsArray e UseMaxSize
    Private Sub AddChannelFlagColumns(ByVal ChannelsTable As DataTable, isOnLine As Boolean)
        ' bisogna mettre a true quando la variabile è un array in particolare i charstring
        Dim NewVersion As ECTVersion = New ECTVersion(4, 11, 12, 0)

        If VersioneMinoreOUguale_COMPLETA(_device.FileVers, NewVersion) Or Not _device.SignatureIsOk Then
            If Not ChannelsTable.Columns.Contains("IsArray") Then
                ' The column comes from AggiungiCampo and starts empty in every row, so the loop
                ' below fills it in for every existing channel.
                ChannelsTable.Columns.Add(AggiungiCampo("IsArray", 1, isOnLine))
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "Channels add field IsArray"
                For Each rigaChannel As DataRow In ChannelsTable.Rows ' FactoryName è fatto a posta lo devo cercare anche se non è esportato chissà perchè 
                    Dim Nome As String = CStr(rigaChannel("FactoryName"))
                    ' A channel counts as an array when its FactoryName ends in "]". For example
                    ' "Buffer[8]" gives True and "Speed" gives False.
                    rigaChannel("IsArray") = Nome.EndsWith("]")
                Next
            End If
            ' UseMaxSize is filled after IsArray because each row's value is read from IsArray.
            ' That column exists at this point, whether it was just added or was already present.
            If Not ChannelsTable.Columns.Contains("UseMaxSize") Then
                ChannelsTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, isOnLine))
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "Channels add field UseMaxSize"
                For Each rigaChannel As DataRow In ChannelsTable.Rows ' FactoryName è fatto a posta lo devo cercare anche se non è esportato chissà perchè 
                    ' Rows that are not arrays always get False. Array rows are decided by NByte
                    ' against NByteSingleValue when that column exists, and get True when it does
                    ' not.
                    If CBool(rigaChannel("IsArray")) Then
                        Dim Nome As String = CStr(rigaChannel("FactoryName"))
                        ' usare il fatto che NByteSingleValue è già aggiunto .....
                        If ChannelsTable.Columns.Contains("NByteSingleValue") Then
                            ' Only when the total size is larger than one element does the result
                            ' depend on the table. For example NByte 16 with NByteSingleValue 1
                            ' goes to the table switch, while 4 with 4 gives False.
                            If CInt(rigaChannel("NByte")) > CInt(rigaChannel("NByteSingleValue")) Then 'metto certo
                                ' The same routine serves more than one table and chooses its rule
                                ' by TableName. "Channels" looks at the second byte of Type,
                                ' "CalibrationValues" looks at Type itself, and any other table
                                ' name gets True.
                                Select Case ChannelsTable.TableName
                                    Case "Channels"
                                        ' Takes the second-lowest byte of Type and scales it back
                                        ' by 256. For example, Type 770 gives 770\256 = 3,
                                        ' so TypeValue is 768 and UseMaxSize is
                                        ' True. Integer division drops the low byte, so
                                        ' 896 gives 3, then 768.
                                        Dim TypeValue As Integer = ((CInt(rigaChannel("Type")) \ 256) And 255) * 256
                                        ' Byte values 2 to 5 give True and 0 or 1 give False. For
                                        ' example Type 300 gives 300\256 = 1, so TypeValue is 256
                                        ' and the result is False.
                                        Select Case TypeValue
                                            Case 512, 768, 1024, 1280
                                                rigaChannel("UseMaxSize") = True
                                            Case 0, 256
                                                rigaChannel("UseMaxSize") = False
                                            ' Any other byte value also lands on True. For example
                                            ' Type 1536 gives byte 6, so TypeValue is 1536 and the
                                            ' result is True.
                                            Case Else
                                                ' dovrebbe essere MAI raggiunto
                                                rigaChannel("UseMaxSize") = True
                                        End Select
                                    Case "CalibrationValues"
                                        ' Here the whole Type value decides, with no byte split.
                                        ' Type 1 or 9 gives False, and any other value, such as 2
                                        ' or 10, gives True.
                                        Select Case CInt(rigaChannel("Type"))
                                            Case 1, 9
                                                rigaChannel("UseMaxSize") = False
                                            Case Else
                                                rigaChannel("UseMaxSize") = True
                                        End Select
                                    Case Else
                                        rigaChannel("UseMaxSize") = True
                                End Select

                            Else
                                rigaChannel("UseMaxSize") = False
                            End If
                        Else
                            rigaChannel("UseMaxSize") = True
                        End If

                    Else
                        rigaChannel("UseMaxSize") = False
                    End If
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Replaces an Int16 "Signed" column in the named table with a Boolean column of the same name.
    ''' A value of 1 maps to True, and any other number, such as 0 or 2, maps to False. Nothing
    ''' happens when the column is missing or is no longer Int16, so a second call changes nothing.
    ''' </summary>
    Private Sub ConvertSignedColumnToBoolean(NomeTabella As String)
        ' cambio il tipo di campo Signed da numerico a boolean 
        Dim Direction As DataTable = _device.DeviceDataSet.Tables(NomeTabella)
        If Direction.Columns.Contains("Signed") AndAlso Direction.Columns.Item("Signed").DataType.Equals(System.Type.GetType("System.Int16")) Then
            ' The values pass through a temporary SignedB column because a DataColumn's DataType
            ' cannot be changed once the table holds rows. Copying the values out, dropping the
            ' column and adding it again is how the name "Signed" is kept.
            Dim colonnadatypeboolean As DataColumn = Direction.Columns.Add("SignedB", System.Type.GetType("System.Boolean"))
            For Each Rigat As DataRow In Direction.Rows
                Rigat.Item("SignedB") = CShort(Rigat("Signed")) = 1
            Next
            Direction.Columns.Remove("Signed")
            ' The new Signed column is appended after all other columns, so its ordinal position
            ' differs from the original column's.
            Dim colonnadatypenumeric As DataColumn = Direction.Columns.Add("Signed", System.Type.GetType("System.Boolean"))
            For Each Rigat As DataRow In Direction.Rows
                Rigat.Item("Signed") = CBool(Rigat("SignedB"))
            Next
            Direction.Columns.Remove("SignedB")
            ' Only LogicallyDeclaredChangeFlag is raised here. No line is added to either
            ' ModificaIniziale log.
            _device.LogicallyDeclaredChangeFlag = True
        End If
        Direction = Nothing
    End Sub


    ''' <summary>
    ''' Drops the ID, BitRate and AppID columns from PrgProgrammerHeader for files older than
    ''' 4.6.16.0. It returns True if at least one of them was removed, and False when the table is
    ''' missing.
    ''' </summary>
    Private Function RemoveProgrammerHeaderColumns() As Boolean
        Dim Ritorno As Boolean = False

        Dim NewVersion As ECTVersion = New ECTVersion(4, 6, 16, 0)

        ' Uses VersioneMaggioreOUguale_Main rather than the _COMPLETA comparison. Files at or
        ' above the version return at once whatever SignatureIsOk says.
        If VersioneMaggioreOUguale_Main(_device.FileVers, NewVersion) Then
            Return Ritorno
        End If
        If _device.DeviceDataSet.Tables.Contains("PrgProgrammerHeader") Then
            If _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Contains("ID") Then
                _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Remove("ID")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeContenuto = True
                ' These removals count as content changes, not structure changes. Each removed
                ' column appends the same "PrgProgrammerHeader" line, so removing all three writes
                ' three identical lines.
                _device.ModificaInizialeContenuto_string += vbCrLf & "PrgProgrammerHeader"
            End If
            If _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Contains("BitRate") Then
                _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Remove("BitRate")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeContenuto = True
                _device.ModificaInizialeContenuto_string += vbCrLf & "PrgProgrammerHeader"
            End If
            If _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Contains("AppID") Then
                _device.DeviceDataSet.Tables("PrgProgrammerHeader").Columns.Remove("AppID")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeContenuto = True
                _device.ModificaInizialeContenuto_string += vbCrLf & "PrgProgrammerHeader"
            End If
        End If

        Return Ritorno
    End Function


    ''' <summary>
    ''' Has no version check and runs for every file. If ELFData is missing, it creates the table
    ''' with seven columns and one empty row. Otherwise it adds a missing AutomaticValidation or
    ''' ELFDate column and turns an Integer ELFIDStringAddress into a String. Both paths end by
    ''' setting a null AutomaticValidation in the first row to False.
    ''' </summary>
    Private Function ApplyPendingStructureChanges() As Boolean
        Dim Ritorno As Boolean = False

        If Not _device.DeviceDataSet.Tables.Contains("ELFData") Then
            Dim ColonnaElf As DataTable = _device.DeviceDataSet.Tables.Add("ELFData")
            ColonnaElf.Columns.Add(AggiungiCampo("ELFName", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("ELFDate", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("ELFIDStringName", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("ELFIDStringAddress", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("ELFIDStringSize", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("ELFIDStringValue", 10))
            ColonnaElf.Columns.Add(AggiungiCampo("AutomaticValidation", 1))
            ' The single empty row gives the final null check a row to read. Every field in it
            ' starts as DBNull.
            ColonnaElf.Rows.Add()
            Ritorno = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string += vbCrLf & "add table ELFData"
        Else
            Dim ColonnaElf As DataTable = _device.DeviceDataSet.Tables("ELFData")
            If Not ColonnaElf.Columns.Contains("AutomaticValidation") Then
                ColonnaElf.Columns.Add(AggiungiCampo("AutomaticValidation", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ELFData add field AutomaticValidation"
            End If
            If Not ColonnaElf.Columns.Contains("ELFDate") Then
                ColonnaElf.Columns.Add(AggiungiCampo("ELFDate", 10))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ELFData add field ELFDate"
            End If
            ' In this conversion only the value in row 0 is read out and written back. The new
            ' String column starts empty in any other rows. The step sets Ritorno but raises no
            ' change flags and writes no log line.
            If ColonnaElf.Columns("ELFIDStringAddress").DataType Is GetType(Integer) Then
                Ritorno = True
                Dim ValoreStringa As String = ""
                If ColonnaElf.Rows.Count > 0 Then
                    ValoreStringa = Convert.ToString((ColonnaElf.Rows(0)("ELFIDStringAddress")))
                End If
                ColonnaElf.Columns.Remove("ELFIDStringAddress")
                ' The third argument of this Add overload is an expression. An empty string makes
                ' it a plain data column.
                ColonnaElf.Columns.Add("ELFIDStringAddress", GetType(String), "")
                If ColonnaElf.Rows.Count > 0 Then
                    ColonnaElf.Rows(0)("ELFIDStringAddress") = ValoreStringa
                End If

            End If
        End If
        ' Runs after both branches. On a freshly created table the all-null row hits this check,
        ' so that table reports both a structure change and a content change.
        If IsDBNull(_device.DeviceDataSet.Tables("ELFData").Rows(0)("AutomaticValidation")) Then
            _device.DeviceDataSet.Tables("ELFData").Rows(0)("AutomaticValidation") = False
            Ritorno = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeContenuto = True
            _device.ModificaInizialeContenuto_string += vbCrLf & "ELFData AutomaticValidation null"
        End If

        Return Ritorno
    End Function


    Private Function EnsureValidationResultTable() As Boolean
        Dim Ritorno As Boolean = False

        Dim NewVersion As ECTVersion = New ECTVersion(4, 11, 0, 0)

        ' And evaluates both sides. A 4.12 file with a bad signature still goes through the checks
        ' below.
        If VersioneMaggioreOUguale_COMPLETA(_device.FileVers, NewVersion) And _device.SignatureIsOk Then
            Return Ritorno
        End If

        If Not _device.DeviceDataSet.Tables.Contains("ValidationResult") Then
            Dim ColonnaElf As DataTable = _device.DeviceDataSet.Tables.Add("ValidationResult")
            ColonnaElf.Columns.Add(AggiungiCampo("OverallValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("ChannelsValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationsValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationTypesValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationValuesValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationLimitsValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationCurvesValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationSharedAxesValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationMapsValidationResult", 1))
            ColonnaElf.Columns.Add(AggiungiCampo("CalibrationCuboidsValidationResult", 1))
            ' The new row's fields stay DBNull, because no null replacement follows here as it
            ' does for ELFData.
            ColonnaElf.Rows.Add()
            Ritorno = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string += vbCrLf & "add table ValidationResult"

        Else
            Dim ColonnaElf As DataTable = _device.DeviceDataSet.Tables("ValidationResult")
            If Not ColonnaElf.Columns.Contains("CalibrationTypesValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationTypesValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationTypesValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationValuesValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationValuesValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationValuesValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationLimitsValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationLimitsValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationLimitsValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationCurvesValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationCurvesValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationCurvesValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationMapsValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationMapsValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationMapsValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationCuboidsValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationCuboidsValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationCuboidsValidationResult"
            End If
            If Not ColonnaElf.Columns.Contains("CalibrationSharedAxesValidationResult") Then
                ColonnaElf.Columns.Add(AggiungiCampo("CalibrationSharedAxesValidationResult", 1))
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "ValidationResult add field CalibrationSharedAxesValidationResult"
            End If
        End If

        Return Ritorno
    End Function

    Private Function RemoveLsbMsbColumns() As Boolean
        Dim Ritorno As Boolean = False

        Dim NewVersion As ECTVersion = New ECTVersion(4, 6, 8, 0)
        If VersioneMaggioreOUguale_Main(_device.FileVers, NewVersion) And _device.SignatureIsOk Then
            Return Ritorno
        End If
        '###################
        For Each Tabella As DataTable In _device.DeviceDataSet.Tables

            If Tabella.Columns.Contains("LSB_MSB") Then
                Tabella.Columns.Remove("LSB_MSB")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & Tabella.TableName & " remove field LSB_MSB"
            End If
            If Tabella.Columns.Contains("LsbMsb") Then
                Tabella.Columns.Remove("LsbMsb")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & Tabella.TableName & " remove field LsbMsb"
            End If
        Next
        '#############
        Return Ritorno
    End Function


    ''' <summary>
    ''' If Groups is missing, it is built as a copy of CalibrationGroups without the
    ''' CalibrationTypeID column. If Groups exists, any CalibrationGroups rows whose ID is not yet
    ''' in Groups are appended. Both paths end by passing _device to
    ''' ZenbeDor.EliminoGruppiDuplicati. When neither table exists, nothing is built.
    ''' </summary>
    Private Function FixGroupsTable() As Boolean
        Dim Ritorno As Boolean = False
        ' aggiunta la tabella Groups per salvare i Gruppi Generici
        Dim TabellaSorgente As DataTable
        Dim TabellaDestinazione As DataTable
        '###################################################
        If Not _device.DeviceDataSet.Tables.Contains("Groups") Then
            If _device.DeviceDataSet.Tables.Contains("CalibrationGroups") Then
                ' la tabella CalibrationGroups ha il campo CalibrationTypeID che nella Groups non c'è
                TabellaSorgente = _device.DeviceDataSet.Tables("CalibrationGroups").Copy()
                LandaVik.DataSetUtilitiesModule.CopyTables(_device.DeviceDataSet.Tables("CalibrationGroups"), TabellaSorgente, "")
                TabellaSorgente.TableName = "Groups"
                ' The copy is renamed to Groups before it is added, so the DataSet never holds two
                ' tables with the same name.
                _device.DeviceDataSet.Tables.Add(TabellaSorgente)
                _device.DeviceDataSet.Tables("Groups").Columns.Remove("CalibrationTypeID")
                Ritorno = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += vbCrLf & "add table Groups"
                If LandaVik.DataSetUtilitiesModule.ShortenTables(_device.DeviceDataSet.Tables("Groups"), True) Then
                End If
            End If
        Else
            Try
                Dim changesflag As Boolean = False
                TabellaSorgente = _device.DeviceDataSet.Tables("CalibrationGroups")
                TabellaDestinazione = _device.DeviceDataSet.Tables("Groups")
                ' When CalibrationGroups is missing, Tables returns Nothing and this whole merge
                ' is skipped.
                If Not IsNothing(TabellaSorgente) Then
                    For iRec = 0 To TabellaSorgente.Rows.Count - 1 'select * CalibrationGroup
                        Dim RiferimentoGroups As String = CStr(TabellaSorgente.Rows(iRec)("ID"))
                        Dim DaAggiungere As Boolean = False
                        For j = 0 To TabellaDestinazione.Rows.Count - 1
                            ' DaAggiungere becomes True when a Groups row has the same ID,
                            ' compared case-insensitively, so "grp1" matches "GRP1". Only rows
                            ' with no match are appended.
                            If (String.Compare(RiferimentoGroups, CStr(TabellaDestinazione.Rows(j)("ID")), True) = 0) Then
                                DaAggiungere = True
                                Exit For
                            End If
                        Next
                        If Not DaAggiungere Then
                            changesflag = True
                            ' quello che non è nella Groups va aggiunto a Groups
                            TabellaDestinazione.Rows.Add()
                            Dim rigaDestinazione As Integer = TabellaDestinazione.Rows.Count - 1
                            ' Values are copied by Groups' column names, so every Groups column
                            ' must also exist in CalibrationGroups. A missing one throws and ends
                            ' up in the Catch. Rows already appended stay, and Ritorno stays
                            ' False.
                            For Each colonna As DataColumn In TabellaDestinazione.Columns
                                TabellaDestinazione.Rows(rigaDestinazione)(colonna.ColumnName) = TabellaSorgente.Rows(iRec)(colonna.ColumnName)
                            Next
                        End If
                    Next
                    '--------------------
                    If changesflag Then
                        Ritorno = True
                        _device.LogicallyDeclaredChangeFlag = True
                        _device.ModificaInizialeStruttura = True
                        _device.ModificaInizialeStruttura_string += vbCrLf & "fix table Groups"
                    End If
                    '-------------------
                End If
            Catch ex As Exception
                ' The error is only passed to SuperDebugPrint. The method then goes on to the call
                ' below.
                SuperDebugPrint("errore " & ex.Message)
            End Try
        End If

        ' Called on every path, even when nothing above changed. Whatever it does is not reflected
        ' in the return value.
        ZenbeDor.EliminoGruppiDuplicati(_device)


        Return Ritorno
    End Function

#End Region ' Correzioni

End Class
End Namespace
