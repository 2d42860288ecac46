' Brings a device's DataSet up to the layout the rest of the library reads, working mainly on the
' "Channels" table. RiesaminaStrutturaCampiChannels adds and removes per-language columns, adds
' columns gated by the file version in _device.FileVers or a failed signature check, and resets
' column default values. ConvertDecimalColumnsToDouble rebuilds Decimal columns as Double in every
' table, and ChangeDefaultColumnType retypes the Int32 "Default" column as Single. Every change
' sets _device.ModificaInizialeStruttura and appends a line to ModificaInizialeStruttura_string,
' so callers get one log of everything altered. All methods read the _device and SharedVariables
' fields without checking them, so both must be assigned first.
Imports GallaNor.CommonModuleAC
Imports LandaVik
Imports LandaVik.VersionModule
Imports Microsoft.VisualBasic.ControlChars
Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice
    ''' <summary>
    ''' Supplies extern_UltimoIndicelingua, the highest language index, which decides which
    ''' VarNameL/DescL columns are kept or removed.
    ''' </summary>
    Private SharedVariables As IxdeLioSharedVariablesClass
    ''' <summary>
    ''' Device whose DeviceDataSet, FileVers, SignatureIsOk and change log every method here reads
    ''' or updates.
    ''' </summary>
    Private _device As ECTDevice

    ''' <summary>
    ''' Reshapes the "Channels" table in place and returns True if any column was added, removed or
    ''' had its default changed. The language columns come first, then the Oscilloscope column, then
    ''' the version-gated blocks in ascending version order. Each block tests Contains before
    ''' adding, so running the method again on an already migrated table adds nothing and logs
    ''' nothing.
    ''' </summary>
    Public Function RiesaminaStrutturaCampiChannels() As Boolean

        Dim i As Int32
        Dim j As Int32
        Dim x As String
        Dim TrovataColonnaDaCancellare As Boolean

        Dim RiesaminaStrutturaCampiChannelsNecessario As Boolean = False

        ' Visits each language index from 0 to extern_UltimoIndicelingua inclusive and makes sure
        ' both a name column and a description column exist for it.
        For i = 0 To SharedVariables.extern_UltimoIndicelingua

            ' Str gives a leading space for non-negative numbers and Trim removes it, so index 3
            ' gives "VarNameL3" and not "VarNameL 3".
            x = "VarNameL" & Trim(Str(i))
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains(x)) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo(x, Costanti.ECTFieldType.ECTString, Nothing))
                ' A new language column is filled from the previous language's column. Language 0
                ' has no predecessor and stays empty. The loop runs upward, so if L1 and L2 are
                ' both missing, L1 is filled from L0 first and L2 is then filled from the new L1,
                ' so L0's text spreads to every added language.
                If i > 0 Then
                    Dim xOld As String
                    Dim row As DataRow
                    xOld = "VarNameL" & Trim(Str(i - 1))
                    For Each row In _device.DeviceDataSet.Tables("Channels").Rows
                        row.Item(x) = row.Item(xOld)
                        RiesaminaStrutturaCampiChannelsNecessario = True
                    Next
                End If
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field " & x
            End If

            ' Same add-and-copy rule for the description columns, handled separately, so a table
            ' can gain DescL columns even when its VarNameL columns already exist.
            x = "DescL" & Trim(Str(i))
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains(x)) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo(x, Costanti.ECTFieldType.ECTString, Nothing))
                If i > 0 Then
                    Dim xOld As String
                    Dim row As DataRow
                    xOld = "DescL" & Trim(Str(i - 1))
                    For Each row In _device.DeviceDataSet.Tables("Channels").Rows
                        row.Item(x) = row.Item(xOld)
                        RiesaminaStrutturaCampiChannelsNecessario = True
                    Next
                End If
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field " & x
            End If

        Next i

        ' Removes language columns above the current last index, up to a fixed ceiling of 10. For
        ' example, with last index 2 it checks indices 3 through 10; columns beyond index 10 are
        ' never examined.
        For i = SharedVariables.extern_UltimoIndicelingua + 1 To 10
            x = "VarNameL" & Trim(Str(i))
            If (_device.DeviceDataSet.Tables("Channels").Columns.Contains(x)) Then
                TrovataColonnaDaCancellare = False
                ' Scans the columns by position to find the index of the one to remove. Exit For
                ' leaves j at the match, so RemoveAt(j - 1) deletes exactly that column.
                For j = 1 To _device.DeviceDataSet.Tables("Channels").Columns.Count
                    If x = _device.DeviceDataSet.Tables("Channels").Columns(j - 1).ColumnName Then
                        TrovataColonnaDaCancellare = True
                        Exit For
                    End If
                Next j
                If TrovataColonnaDaCancellare Then
                    _device.DeviceDataSet.Tables("Channels").Columns.RemoveAt(j - 1)
                    RiesaminaStrutturaCampiChannelsNecessario = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels remove field " & x
                End If
            End If

            x = "DescL" & Trim(Str(i))
            If (_device.DeviceDataSet.Tables("Channels").Columns.Contains(x)) Then
                TrovataColonnaDaCancellare = False
                For j = 1 To _device.DeviceDataSet.Tables("Channels").Columns.Count
                    If x = _device.DeviceDataSet.Tables("Channels").Columns(j - 1).ColumnName Then
                        TrovataColonnaDaCancellare = True
                        Exit For
                    End If
                Next j
                If TrovataColonnaDaCancellare Then
                    _device.DeviceDataSet.Tables("Channels").Columns.RemoveAt(j - 1)
                    RiesaminaStrutturaCampiChannelsNecessario = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels remove field " & x
                End If
            End If

        Next i

        ' The Oscilloscope column is kept only while the dataset has a TabOscilloscope table, and
        ' it is dropped when that table is absent.
        If _device.DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Oscilloscope")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Oscilloscope", Costanti.ECTFieldType.ECTBoolean, False))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Oscilloscope"
            Else
                ' An existing Oscilloscope column whose default is True gets its default reset to
                ' False. Only the default changes; the rows already stored keep their values.
                If CBool(_device.DeviceDataSet.Tables("Channels").Columns("Oscilloscope").DefaultValue) Then
                    _device.DeviceDataSet.Tables("Channels").Columns("Oscilloscope").DefaultValue = False
                    RiesaminaStrutturaCampiChannelsNecessario = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels field default value Oscilloscope"
                End If
            End If

        Else
            If _device.DeviceDataSet.Tables("Channels").Columns.Contains("Oscilloscope") Then
                _device.DeviceDataSet.Tables("Channels").Columns.Remove("Oscilloscope")
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels remove field Oscilloscope"
            End If
        End If

        Dim versgen As New LandaVik.VersionModule.ECTVersion With {.Major = 4, .Minor = 11, .Build = 11, .Revision = 0}

        ' A failed signature check runs the block no matter what the version is. Or, unlike
        ' OrElse, evaluates both operands.
        If VersioneMinore_COMPLETA(_device.FileVers, versgen) Or Not _device.SignatureIsOk Then
            'metto nuovo campo Exportable per i backup
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Exportable")) Then
                ' Exportable is the only column added here with a True default, and an existing
                ' one with a False default is switched to True. The default pass below only
                ' replaces null Boolean defaults, so this True survives it.
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Exportable", Costanti.ECTFieldType.ECTBoolean, True))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Exportable"
            Else
                If Not CBool(_device.DeviceDataSet.Tables("Channels").Columns("Exportable").DefaultValue) Then
                    _device.DeviceDataSet.Tables("Channels").Columns("Exportable").DefaultValue = True
                    RiesaminaStrutturaCampiChannelsNecessario = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels field default value Exportable"
                End If
            End If

            ' The columns from here to Max are added with no default value. The
            ' default-normalising loop below then gives each one its standard default: 0 for the
            ' numeric columns, False for the Boolean ones, "" for Channel_ScalingID.
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("LoggerMaxPer")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("LoggerMaxPer", Costanti.ECTFieldType.ECTSingle, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field LoggerMaxPer"
            End If

            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("LoggerNBytes")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("LoggerNBytes", Costanti.ECTFieldType.ECTInt32, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field LoggerNBytes"
            End If

            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Logger")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Logger", Costanti.ECTFieldType.ECTBoolean, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Logger"
            End If
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Signed")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Signed", Costanti.ECTFieldType.ECTBoolean, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Signed"
            End If
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("NByteSingleValue")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("NByteSingleValue", Costanti.ECTFieldType.ECTInt32, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field NByteSingleValue"
            End If
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Channel_ScalingID")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Channel_ScalingID", Costanti.ECTFieldType.ECTString, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Channel_ScalingID"
            End If

            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Min")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Min", Costanti.ECTFieldType.ECTSingle, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Min"
            End If

            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("Max")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Max", Costanti.ECTFieldType.ECTSingle, Nothing))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Max"
            End If

            'forzo condizioni standard
            For Each colonna As DataColumn In _device.DeviceDataSet.Tables("Channels").Columns
                ' Chooses the standard default from the column's .NET type name. Strings get "",
                ' except Format, which gets "0.###". Booleans get False only when the default is
                ' null. Every other type gets 0. This covers all columns of the table, not only
                ' those added above.
                Select Case colonna.DataType.ToString()
                    Case "System.String"
                        Select Case colonna.ColumnName
                            Case "FactoryName"
                                If IsDBNull(colonna.DefaultValue) Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                ElseIf CType(colonna.DefaultValue, String) <> "" Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                End If
                            ' Format is the one string column whose standard default is not empty.
                            ' Its default is forced to the format pattern "0.###" from both the
                            ' null state and any other text.
                            Case "Format"
                                If IsDBNull(colonna.DefaultValue) Then
                                    colonna.DefaultValue = "0.###"
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                ElseIf CType(colonna.DefaultValue, String) <> "0.###" Then
                                    colonna.DefaultValue = "0.###"
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                End If
                            Case "Unit"
                                If IsDBNull(colonna.DefaultValue) Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                ElseIf CType(colonna.DefaultValue, String) <> "" Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                End If
                            ' Every other string column, including the per-language VarNameL/DescL
                            ' columns and Channel_ScalingID, is given an empty-string default.
                            Case Else
                                If IsDBNull(colonna.DefaultValue) Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                ElseIf CType(colonna.DefaultValue, String) <> "" Then
                                    colonna.DefaultValue = ""
                                    RiesaminaStrutturaCampiChannelsNecessario = True
                                    _device.ModificaInizialeStruttura = True
                                    _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                                End If
                        End Select

                    Case "System.Boolean"
                        ' A Boolean default that is already set is kept even when it is True,
                        ' which preserves the True defaults of Exportable and, when the version
                        ' allows it, IsArray and UseMaxSize.
                        If IsDBNull(colonna.DefaultValue) Then
                            colonna.DefaultValue = False
                            RiesaminaStrutturaCampiChannelsNecessario = True
                            _device.ModificaInizialeStruttura = True
                            _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                        End If
                    Case Else
                        ' Every non-string, non-Boolean type falls here. The default is compared
                        ' as Double, so an Int32 default of 5 becomes 5.0, which is not 0, and is
                        ' reset to 0.
                        If IsDBNull(colonna.DefaultValue) Then
                            colonna.DefaultValue = 0
                            RiesaminaStrutturaCampiChannelsNecessario = True
                            _device.ModificaInizialeStruttura = True
                            _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                        ElseIf CType(colonna.DefaultValue, Double) <> 0 Then
                            colonna.DefaultValue = 0
                            RiesaminaStrutturaCampiChannelsNecessario = True
                            _device.ModificaInizialeStruttura = True
                            _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed default value for field " & colonna.ColumnName
                        End If
                End Select

            Next

        End If

        ' The threshold becomes 4.11.12.0. This block alone uses VersioneMinoreOUguale_COMPLETA,
        ' while the neighbouring blocks use VersioneMinore_COMPLETA.
        versgen.Major = 4
        versgen.Minor = 11
        versgen.Build = 12
        versgen.Revision = 0

        If VersioneMinoreOUguale_COMPLETA(_device.FileVers, versgen) Or Not _device.SignatureIsOk Then
            'metto campo array e aggiorno dati
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("IsArray")) Then
                ' IsArray is filled for existing rows only when the column is created here. On a
                ' later run the column already exists and no rows are recomputed.
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("IsArray", Costanti.ECTFieldType.ECTBoolean, True))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field IsArray"
                'riempio valori array
                For Each row As DataRow In _device.DeviceDataSet.Tables("Channels").Rows
                    Dim FactoryName As String
                    ' A row is marked as an array when its FactoryName ends with "]". For example,
                    ' "Speed[4]" gives True and "Speed" gives False.
                    FactoryName = row.Item("FactoryName")
                    row.Item("IsArray") = (FactoryName.EndsWith("]"))
                Next
            End If
            ' This block reads IsArray from each row, so it has to stay after the IsArray block
            ' that creates and fills that column.
            If Not (_device.DeviceDataSet.Tables("Channels").Columns.Contains("UseMaxSize")) Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("UseMaxSize", Costanti.ECTFieldType.ECTBoolean, True))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field UseMaxSize"
                ' Array rows get True only when the type bits tested below say so. Non-array rows
                ' always get False, even though the column default is True.
                For Each row As DataRow In _device.DeviceDataSet.Tables("Channels").Rows
                    If CBool(row.Item("IsArray")) Then
                        Dim FactoryName As String
                        FactoryName = row.Item("FactoryName")
                        Dim Xtype As Integer
                        ' Type \ 256 is an integer division that truncates. The result is masked
                        ' with And 255 and multiplied back by 256, then compared with 1024. For
                        ' example, Type 1027 gives 4 and then 1024, so UseMaxSize is set to
                        ' True.
                        Xtype = ((CInt(row.Item("Type")) \ 256) And 255) * 256

                        If Xtype = 1024 Then
                            'per un array di stringhe di default UseMaxSize è true per compatibilità
                            row.Item("UseMaxSize") = True
                        Else
                            ' Any other type class gives False. For example, Type 770 gives 770 \
                            ' 256 = 3, then 3 And 255 = 3, then 768, which is not 1024.
                            row.Item("UseMaxSize") = False
                        End If

                    Else
                        row.Item("UseMaxSize") = False
                    End If
                Next

            End If

        End If

        versgen.Major = 4
        versgen.Minor = 11
        versgen.Build = 15
        versgen.Revision = 0
        If VersioneMinore_COMPLETA(_device.FileVers, versgen) Or Not _device.SignatureIsOk Then
            'aggiungo campo OPEN
            If Not _device.DeviceDataSet.Tables("Channels").Columns.Contains("Open") Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Open", Costanti.ECTFieldType.ECTBoolean, False))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field Open"
            End If
        End If

        versgen.Major = 4
        versgen.Minor = 12
        versgen.Build = 134
        versgen.Revision = 0

        If VersioneMinore_COMPLETA(_device.FileVers, versgen) Or Not _device.SignatureIsOk Then
            If Not _device.DeviceDataSet.Tables("Channels").Columns.Contains("ELFVarType") Then
                _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("ELFVarType", Costanti.ECTFieldType.ECTInt16, ELFVarTypeS.Undefined))
                RiesaminaStrutturaCampiChannelsNecessario = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels add field ELFVarType"
            End If
        End If


        ' True if any step above touched the table. The same changes are also recorded on _device
        ' through ModificaInizialeStruttura and its log string.
        Return RiesaminaStrutturaCampiChannelsNecessario
    End Function

    Private Function CheckVirtualChannelsTable() As Boolean

        Dim RiesaminaStrutturaCampiVirtualChannelsNecessario As Boolean = False

        If _device.DeviceDataSet.Tables.Contains("VirtualChannels") Then
        Else
        End If

        Return RiesaminaStrutturaCampiVirtualChannelsNecessario

    End Function
    Private Function ConvertDecimalColumnsToDouble() As Boolean
        Dim x As Boolean = False
        ' The threshold is 4.6.8.0. The conversion is skipped only when
        ' VersioneMaggioreOUguale_Main passes for FileVers and the signature is OK. Any other file
        ' has every table scanned.
        Dim versgen As New LandaVik.VersionModule.ECTVersion With
            {
                .Major = 4,
                .Minor = 6,
                .Build = 8,
                .Revision = 0
            }
        'su file successivi questa parte non serve
        If VersioneMaggioreOUguale_Main(_device.FileVers, versgen) And _device.SignatureIsOk Then
        Else
            'conversione campi tipo decimal in double
            For Each dataTable As System.Data.DataTable In _device.DeviceDataSet.Tables
                ' Removing a column changes the Columns collection, and that would break the For
                ' Each enumerator. So after each replacement the scan exits and restarts, and the
                ' Do loop ends only after a full pass finds no Decimal column.
                Dim cambiato As Boolean
                Do
                    cambiato = False
                    For Each columns As System.Data.DataColumn In dataTable.Columns
                        If columns.DataType.Equals(System.Type.GetType("System.Decimal")) Then
                            Dim tmpcolumn As System.Data.DataColumn
                            Dim NewName As String
                            ' The Double copy is built in a temporary column named "_tmp_". Each
                            ' row's Decimal value is assigned into it and so converted to Double.
                            tmpcolumn = New DataColumn("_tmp_", System.Type.GetType("System.Double"))
                            dataTable.Columns.Add(tmpcolumn)
                            For Each row As DataRow In dataTable.Rows
                                row.Item("_tmp_") = row.Item(columns)
                            Next
                            ' The original name is saved before the column is removed and then
                            ' given to the temporary column. The name survives, but the rebuilt
                            ' column now sits at the end of the table instead of its old position.
                            NewName = columns.ColumnName
                            dataTable.Columns.Remove(columns)
                            dataTable.Columns.Item("_tmp_").ColumnName = NewName
                            ' x reports that at least one column was converted in any table. This
                            ' method does not write to _device's change log.
                            x = True
                            cambiato = True
                            Exit For
                        End If
                    Next
                Loop While cambiato
            Next
        End If
        Return x
    End Function

    ''' <summary>
    ''' Runs only when "Channels" has a "Default" column of type Int32, so after one conversion the
    ''' condition is False and a second call changes nothing. The file version is not checked.
    ''' </summary>
    Private Function ChangeDefaultColumnType() As Boolean
        Dim x As Boolean = False
        If _device.DeviceDataSet.Tables.Contains("Channels") _
            AndAlso _device.DeviceDataSet.Tables("Channels").Columns.Contains("Default") _
            AndAlso _device.DeviceDataSet.Tables("Channels").Columns("Default").DataType.Name.Equals("Int32") Then
            x = True
            Dim Ordinale As Integer
            ' A Single column, Default2, holds the values while Default is dropped and re-created
            ' with the new type. For example, a row with Default 3 ends with Default 3.0.
            _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Default2", Costanti.ECTFieldType.ECTSingle, Nothing))
            For Each row As DataRow In _device.DeviceDataSet.Tables("Channels").Rows
                row.Item("Default2") = row.Item("Default")
            Next
            ' The ordinal is captured before the removal because removing the column discards it.
            ' SetOrdinal then puts the new Default back in its old position, for example ordinal
            ' 5, unlike the Decimal conversion above.
            Ordinale = _device.DeviceDataSet.Tables("Channels").Columns("Default").Ordinal
            _device.DeviceDataSet.Tables("Channels").Columns.Remove("Default")
            _device.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("Default", Costanti.ECTFieldType.ECTSingle, Nothing))
            _device.DeviceDataSet.Tables("Channels").Columns("Default").SetOrdinal(Ordinale)
            For Each row As DataRow In _device.DeviceDataSet.Tables("Channels").Rows
                row.Item("Default") = row.Item("Default2")
            Next
            ' Default2 is dropped once its values are copied back, so the table ends with the same
            ' column names as before.
            _device.DeviceDataSet.Tables("Channels").Columns.Remove("Default2")
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string += ControlChars.NewLine & "Channels changed Default field type"
        End If
        Return x

    End Function

End Class
End Namespace
