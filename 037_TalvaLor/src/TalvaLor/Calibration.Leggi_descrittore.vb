' Loads a table descriptor from the DataSet into the class's shared object and group arrays, then
' works out the layout and conversions of every object. RicavaOggettiSenzaBuchi supplies the
' objects, which are copied into the 1-based OGGETTI_ARRAY, while the Groups table fills
' GRUPPI_ARRAY and num_gruppi. A first pass over the objects fixes the widths and lengths of
' paired limit objects, reads the values that formulas need and maps group IDs. A second pass
' relies on the IndiceOggettoLim entries and dictionary values the first pass leaves, and computes
' each object's conversions and limits. Finally it reconciles descriptor and table sizes, counts
' and hides groups, and rebuilds the lookup dictionaries; any failure returns False at once.
Imports GallaNor
Imports LandaVik

Namespace TalvaLor
Partial Public Class Calibration

    ''' <summary>
    ''' Legge il descrittore della Tabella da caricare in Memoria
    ''' </summary>
    ''' <returns>Boolean flag esito</returns>
    Public Function Leggi_descrittore_dtb(ByVal on_line_mode As Boolean, ByVal silent_mode As Boolean, ByVal parentform As Form, ByVal tuttiString As String, ByRef db As DataSet, _
                                          ByVal descriptor_Coded_name As String, ByVal finestra_corrente As Integer, ByVal HideMsg As Boolean) As Boolean

        ' k is the object index used by both passes, the filler object and the final loops; i
        ' walks the groups when group IDs are matched and counted.
        Dim k As Integer, i As Integer
        Dim r() As Integer
        ' Used two ways: in the first pass it holds the default length (2 or 4) given to a limit
        ' object with no usable partner, and near the end it is overwritten with the descriptor
        ' size from DimensioneDescrittore, which the table size is then compared against.
        Dim descr_in_bytes As Integer
        Dim num_oggetti_ora As Integer

        ' Set from comparing the decoded table name with its PULISCI_STRINGA result and copied
        ' into IllegalNameAndDateField; it stays False when no type-50 text is read.
        Dim to_be As Boolean
        Dim tablename As String = ""

        to_be = False
        ' Cleared first so that, when the descriptor holds no type-50 object, oggetto_NomeEData is
        ' Nothing after the load instead of keeping a value left by a previous call.
        oggetto_NomeEData = Nothing

        Dim oldstartaddress As ULong
        Dim oldtabname As String = ""

        Dim array_note_formule(,) As String = New String(,) {}

        Dim MaxObjectsNumberBefore As Integer
        Dim MaxObjectsNumberAfter As Integer
        Dim forceAsRel As Boolean

        ' Read once from the DataSet and used only in the type-50 branch, where a non-empty value
        ' makes the table name be read even when TabelType is not 0.
        Dim strMapSwitchFieldContent As String = _communication.GetMapSwitchFieldContent(db)

        MaxObjectsNumberBefore = 0
        MaxObjectsNumberAfter = 0
        ' The start address and device name are captured once, before anything is read, and these
        ' copies are what Calcola_limite and Leggi_n_bytes_per_oggetto receive for every object;
        ' Leggi_1_valore_per_oggetto instead reads BasicCalibrationInfo at the moment of its call.
        oldstartaddress = BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
        oldtabname = BasicCalibrationInfo.Devicename

        ' True for the whole method; it is handed unchanged to every Calcola_limite,
        ' Leggi_1_valore_per_oggetto and Leggi_n_bytes_per_oggetto call.
        forceAsRel = True
        ' r starts as a one-slot array and is rebuilt only when the generic group is created at
        ' the end.
        ReDim r(0)
        descr_in_bytes = 0
        ' num_gruppi and num_oggetti are class state read by other methods; both are reset so the
        ' counts reflect only this descriptor. num_gruppi is rebuilt row by row below, num_oggetti
        ' is set from the object list.
        num_gruppi = 0
        num_oggetti = 0

        MaxObjectsNumberBefore = 0
        ' MaxObjectsNumberBefore holds the number of rows in the Groups table, or 0 when the table
        ' is absent, so GRUPPI_ARRAY can be grown to at least that upper bound before
        ' InizializzaNomiGruppiSeNonInizializzati runs.
        If db.Tables.Contains("Groups") Then
            MaxObjectsNumberBefore = db.Tables("Groups").Select().Length
        End If
        ' ReDim Preserve only grows the array: with 5 group rows and an upper bound of 3 the bound
        ' becomes 5 and slots 0 to 3 keep their contents. A larger array is never shrunk.
        If UBound(GRUPPI_ARRAY) < MaxObjectsNumberBefore Then
            ReDim Preserve GRUPPI_ARRAY(MaxObjectsNumberBefore)
        End If
        InizializzaNomiGruppiSeNonInizializzati()

        Dim isEncrypted As Boolean = False
        ' Both conditions must hold: the current database is flagged encrypted and its
        ' CalibrationValues table has an Open column. The flag is only passed on to
        ' RicavaOggettiSenzaBuchi.
        If BasicCalibrationInfo.CurrentDatabaseIsEncrypted And db.Tables("CalibrationValues").Columns.Contains("Open") Then
            isEncrypted = True
        End If
        Dim ListaTemporaneaObjects() As OggettoDescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase() {}
        Dim ListaObjects() As OggettoDescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase() {}
        ' Fills two arrays: ListaTemporaneaObjects, which becomes the working object list and is
        ' used from index 1, and ListaObjects, which in this method only feeds the message below.
        ' The remaining arguments are fixed for this call.
        ECTCalibrationMethods.RicavaOggettiSenzaBuchi(db, ListaTemporaneaObjects, ListaObjects, descriptor_Coded_name, isEncrypted, False, "", False)
        ' A non-empty ListaObjects produces one message listing its entries; an empty one, with
        ' upper bound -1, produces none, and the load carries on either way.
        If UBound(ListaObjects) > -1 Then
            Dim Descr As String = vbCrLf
            For w As Integer = 0 To UBound(ListaObjects)
                ' Each entry adds its FactoryName followed by the description for the current
                ' display column in brackets, then a line break; entries A and B with descriptions
                ' x and y give CRLF, "A (x)", CRLF, "B (y)", CRLF.
                Descr = Descr & CType(ListaObjects(w), OggettoDescrittoreClass).FactoryName & " (" & CType(ListaObjects(w), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1) & ")"
                Descr = Descr & vbCrLf
            Next
            ' Message 11 is skipped when HideMsg is True; silent_mode and the parent form are
            ' passed on to Filtered_Gestione_MsgBox as well.
            If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 11, Descr)
        End If
        ' The object count is the upper bound of the working list, because its slot 0 is not used:
        ' a list with bound 7 gives 7 objects at indexes 1 to 7. An empty list gives -1, and every
        ' loop bounded by this count then runs zero times.
        MaxObjectsNumberAfter = UBound(ListaTemporaneaObjects)

        ' OGGETTI_ARRAY is only grown, never shrunk, so slots above the new count can still hold
        ' objects from an earlier call; the loops below stop at MaxObjectsNumberAfter or
        ' num_oggetti and do not reach them.
        If MaxObjectsNumberAfter > UBound(OGGETTI_ARRAY) Then
            ReDim Preserve OGGETTI_ARRAY(MaxObjectsNumberAfter)
        End If
        ' Slot 0 of the working list is skipped so OGGETTI_ARRAY stays 1-based; each slot ends up
        ' holding what Clone returns for the matching list entry.
        For j As Integer = 1 To UBound(ListaTemporaneaObjects)
            OGGETTI_ARRAY(j) = New OggettoDescrittoreClassFromDatabase
            OGGETTI_ARRAY(j) = CType(ListaTemporaneaObjects(j).Clone, OggettoDescrittoreClassFromDatabase)
        Next
        num_oggetti = MaxObjectsNumberAfter

        ' set up dell'array che contiene il numero di oggetto limite superiore per ogni tipo di oggetto
        For q As Integer = 1 To UBound(IndiceOggettoLim)
            ' Every limit index from 1 upward is zeroed, so in the first pass a value above 0
            ' means an object of that type has already been met in this descriptor. Slot 0 is left
            ' as it is.
            IndiceOggettoLim(q) = 0
        Next
        For g As Integer = 1 To UBound(GRUPPI_ARRAY)
            ' Every existing group slot from 1 up is reset, including slots beyond the number of
            ' rows about to be read, before the Groups rows are copied in.
            GRUPPI_ARRAY(g).Initialize()
        Next

        ' set up dell'array contenente i nomi dei gruppi di oggetti
        Dim gruppoLettoFromDb As DataRow()
        Dim temprow As DataRow
        If db.Tables.Contains("Groups") Then
            ' Rows are taken in the order Select returns them; a missing Groups table gives an
            ' empty row array, which leaves num_gruppi at 0 and leads to the generic group further
            ' down.
            gruppoLettoFromDb = db.Tables("Groups").Select()
        Else
            gruppoLettoFromDb = New DataRow() {}
        End If
        Dim trovato_gruppo As Boolean
        For gr As Integer = 0 To gruppoLettoFromDb.Length - 1

            temprow = gruppoLettoFromDb(gr)

            ' Groups are numbered from 1, the first row going to slot 1; these numbers are what
            ' each object's groupNList stores.
            num_gruppi = num_gruppi + 1

            If UBound(GRUPPI_ARRAY) < num_gruppi Then
                ReDim Preserve GRUPPI_ARRAY(num_gruppi)
            End If
            InizializzaNomiGruppiSeNonInizializzati()
            ' Names 1 to 10 come from columns VarNameL0 to VarNameL9, so nome(j) reads column j-1:
            ' Trim(Str(3)) gives "3", hence nome(4) comes from VarNameL3.
            For j As Integer = 1 To 10
                If db.Tables("Groups").Columns.Contains("VarNameL" & Trim(Str(j - 1))) Then
                    ' A blank column falls back to the first name: if VarNameL3 is empty, nome(4)
                    ' copies nome(1). A blank VarNameL0 leaves nome(1) untouched, so it keeps its
                    ' previous value.
                    If Not Trim(CType(temprow("VarNameL" & Trim(Str(j - 1))), String)) = "" Then
                        GRUPPI_ARRAY(num_gruppi).nome(j) = CType(temprow("VarNameL" & Trim(Str(j - 1))), String)
                    Else
                        If j > 1 Then
                            GRUPPI_ARRAY(num_gruppi).nome(j) = GRUPPI_ARRAY(num_gruppi).nome(1)
                        End If
                    End If
                Else
                    ' A missing column is handled like a blank one, copying nome(1) into every
                    ' slot from 2 upward; nome(1) is always handled first because the loop starts
                    ' at 1.
                    If j > 1 Then
                        GRUPPI_ARRAY(num_gruppi).nome(j) = GRUPPI_ARRAY(num_gruppi).nome(1)
                    End If

                End If
            Next
            ' The ID is stored upper-cased; object group lists are compared against this stored
            ' value, and the parent check at the end uses it as a dotted prefix.
            GRUPPI_ARRAY(num_gruppi).ID_Db = CType(temprow("ID"), String).ToUpper
            ' Without a Visible column a group starts visible; with one, the stored value is used.
            ' Only visible groups can be matched to objects below, and groups left empty are
            ' re-decided near the end.
            If temprow.Table.Columns.Contains("Visible") Then
                GRUPPI_ARRAY(num_gruppi).GroupISVisible = CType(temprow("Visible"), Boolean)
            Else
                GRUPPI_ARRAY(num_gruppi).GroupISVisible = True
            End If
            ' Notes default to an empty string when the column is absent.
            If temprow.Table.Columns.Contains("Notes") Then
                GRUPPI_ARRAY(num_gruppi).Notes = CType(temprow("Notes"), String)
            Else
                GRUPPI_ARRAY(num_gruppi).Notes = ""
            End If
        Next
        Dim DictionaryVariabiliConValore As New Dictionary(Of String, CalibrationValueStructureAndContent)
        ' RicavaVariabiliFormule fills the dictionary keyed by factory name; the first pass then
        ' stores the scaled value of each type-1 object whose name is a key, and every
        ' Calcola_conv_da_padre call in the second pass receives the filled dictionary.
        RicavaVariabiliFormule(db, DictionaryVariabiliConValore, descriptor_Coded_name)

        ' Limit type 1 is set to -1 rather than 0, so a row whose LimitType is 1 gets
        ' indice_correlato -1 in the second pass. The first pass records only types 12 to 30, so
        ' this slot keeps -1.
        IndiceOggettoLim(1) = -1

        ' First pass: in object order it fixes the width and length of limit objects, reads the
        ' values formula objects need and maps each object's group IDs. It must finish before the
        ' second pass, which reads IndiceOggettoLim and the dictionary values this pass leaves
        ' behind.
        For k = 1 To MaxObjectsNumberAfter
            Select Case CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo
                ' Types 12 and 22 form a pair sharing one layout. Each records itself as the
                ' latest object of its type, then copies start and length from its partner when
                ' the partner was already met and has a length above 0; otherwise it takes 4
                ' bytes. So the first of the pair to be met gets length 4 and the later one takes
                ' its partner's position.
                Case 12
                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k
                    If IndiceOggettoLim(22) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(22)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(22)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(22)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            ' The partner exists but has length 0, so this object gets 4 bytes
                            ' instead of copying a zero length.
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 4
                            descr_in_bytes = 4
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 4
                        descr_in_bytes = 4
                    End If
                    ' Calcola_limite works on object k with the addresses captured at entry and
                    ' the calibration byte array; a False result ends the whole load without a
                    ' message from this method.
                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' Mirror of type 12: here the partner is the latest type-12 object.
                Case 22

                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k
                    If IndiceOggettoLim(12) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(12)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(12)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(12)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 4
                            descr_in_bytes = 4
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 4
                        descr_in_bytes = 4
                    End If
                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' Types 13 and 23 pair the same way but allow a one-byte form: a declared length
                ' of 1 gives BytesSingolaVar 1 and a default length of 2, any other length gives
                ' BytesSingolaVar 2 and a default of 4. A type-13 object of length 1 met before
                ' any type 23 thus ends with length 2.
                Case 13

                    If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 1 Then
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 1
                        descr_in_bytes = 2
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        descr_in_bytes = 4
                    End If
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k

                    If IndiceOggettoLim(23) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(23)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(23)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(23)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                    End If
                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' Mirror of type 13, paired with the latest type-13 object.
                Case 23

                    If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = 1 Then
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 1
                        descr_in_bytes = 2
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        descr_in_bytes = 4
                    End If
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k

                    If IndiceOggettoLim(13) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(13)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(13)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(13)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                    End If
                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' Types 14 to 20 each pair with the type ten higher: a type-16 object copies start
                ' and length from the latest type-26 object when one was met with a length above
                ' 0, and otherwise gets 4 bytes. The width is 2 bytes in every case.
                Case 14, 15, 16, 17, 18, 19, 20

                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                    descr_in_bytes = 4
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k

                    If IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo + 10) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo + 10)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo + 10)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo + 10)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                    End If

                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' Types 24 to 30 pair with the type ten lower, so a type-26 object looks up the
                ' latest type-16 object; the rest matches the branch above.
                Case 24, 25, 26, 27, 28, 29, 30
                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                    descr_in_bytes = 4
                    IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo) = k

                    If IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo - 10) > 0 Then
                        If CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo - 10)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo - 10)), OggettoDescrittoreClass).byte_inizio.QByte
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = CType(OGGETTI_ARRAY(IndiceOggettoLim(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo - 10)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        Else
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                        End If
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = descr_in_bytes
                    End If
                    If Not Calcola_limite(on_line_mode, k, oldtabname, oldstartaddress, forceAsRel, Calibration_0based_Array) Then
                        Return False
                    End If

                ' A type-1 object is handled in this pass only if RicavaVariabiliFormule listed
                ' its factory name; its current value is read from the table and stored, scaled,
                ' in the dictionary so the conversions of the second pass can use it.
                Case 1
                    If DictionaryVariabiliConValore.ContainsKey(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName) Then
                        Dim LocalArray(3) As Byte
                        ' LocalArray has four bytes, indexes 0 to 3, enough for the widest value
                        ' read here; Leggi_1_valore_per_oggetto receives the live device name and
                        ' start address rather than the copies taken at entry.
                        Leggi_1_valore_per_oggetto(on_line_mode, OGGETTI_ARRAY(k), LocalArray, BasicCalibrationInfo.Devicename, BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), forceAsRel)
                        Dim TemporayWord As UInt32
                        ' The four bytes become one unsigned word in the machine's byte order; on
                        ' a little-endian machine the bytes 0x34, 0x12, 0, 0 give 0x1234, that is
                        ' 4660.
                        TemporayWord = System.BitConverter.ToUInt32(LocalArray, 0)
                        With OGGETTI_ARRAY(k)

                            Dim Result As Double
                            ' A width of 2 or more passes the whole word to the scaling of row 2;
                            ' a smaller width passes the word narrowed to a Byte with CByte.
                            If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar >= 2 Then
                                Result = .riga(2).Scaling.BintoingDouble_X(TemporayWord, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed)
                            Else
                                Dim tempbyte8 As Byte
                                tempbyte8 = CByte(TemporayWord)
                                Result = .riga(2).Scaling.BintoingDouble_X(tempbyte8, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed)
                            End If
                            ' The dictionary receives the scaled value as it is, negative or
                            ' fractional.
                            DictionaryVariabiliConValore(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName).Value = Result
                        End With
                    End If

                Case Else

            End Select

            ' si tratta di associare i gruppi che compaiono nella lista al banale indice in chiaro e siccome i gruppi sono 1 based si tratta di mettere un + 1

            trovato_gruppo = False
            ' groupNList is given the same upper bound as groupList, so position j of one matches
            ' position j of the other; a position whose ID finds no group keeps the default value
            ' of a freshly dimensioned array.
            ReDim CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupNList(UBound(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList))

            ' Each group ID is compared with groups 1 to num_gruppi in order; the first visible
            ' group with an equal ID_Db wins and its 1-based number is stored. Hidden groups never
            ' match, so an object whose only groups are hidden counts as ungrouped.
            For j As Integer = 0 To UBound(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList)
                For i = 1 To num_gruppi
                    If GRUPPI_ARRAY(i).ID_Db = CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList(j) And GRUPPI_ARRAY(i).GroupISVisible Then
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupNList(j) = i
                        trovato_gruppo = True
                        Exit For
                    End If
                Next
            Next


            ' An object with no matched group, other than types 50 and 10, gets a new type: 51 if
            ' it occupies bytes, 52 if its length is 0. Both values fall through to Case Else in
            ' the second pass, and type-51 objects are left out of the group counts.
            If (Not trovato_gruppo) And (Not CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 50) And (Not CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 10) Then
                ' cambia tipo solo per oggetti che nn sono nuovi oggetti o tag a nessun gruppo
                If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 51
                Else
                    CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 52
                End If
            End If

        Next

        ' Second pass: per object type it sets dimension and width fields, links each non-absolute
        ' row to the latest object of its limit type, derives the row's conversion and narrows its
        ' limits. A failed conversion shows message 172 with the object's description, unless
        ' HideMsg is set, and returns False.
        For k = 1 To MaxObjectsNumberAfter
            With OGGETTI_ARRAY(k)
                Select Case CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo
                    ' Type 50 carries text that is decoded and split into the name, date and time
                    ' fields; every type-50 object is recorded in oggetto_NomeEData, so with
                    ' several the last one remains.
                    Case 50
                        Dim TotalBytes As Integer
                        ' TotalBytes is the table size needed to hold the object's last byte: start
                        ' 100 and length 32 give 132. For TabelType 1 the load stops when the table
                        ' size is below that; a table of 120 shows message 173 with "  120 < 132".
                        TotalBytes = CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte + CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                        If BasicCalibrationInfo.TabelType = 1 AndAlso _
                           BasicCalibrationInfo.num_bytes_tabella < TotalBytes Then
                            If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _
                                                    _languageCode, MsgBoxStyle.OkOnly, 173, _
                                                    "  " & Trim(Str(BasicCalibrationInfo.num_bytes_tabella)) & " < " & Trim(Str(TotalBytes)))
                            Return False
                        End If
                        ' The text is read only for TabelType 0 or when the map-switch field is
                        ' non-empty; otherwise the object is still recorded below, but the name,
                        ' date and time fields and IllegalNameAndDateField are not updated.
                        If BasicCalibrationInfo.TabelType = 0 Or Not strMapSwitchFieldContent = "" Then

                            ' The read buffer has one Int16 per byte of the object, indexes 0 to
                            ' length-1: a length of 32 gives 32 slots.
                            Dim temp(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1) As Int16

                            ' A failed read ends the load; like Calcola_limite, it is given the
                            ' addresses captured at entry.
                            If Not Leggi_n_bytes_per_oggetto(on_line_mode, OGGETTI_ARRAY(k), temp, oldtabname, oldstartaddress, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte, forceAsRel, Calibration_0based_Array) Then
                                Return False
                            End If
                            Dim localbytearray() As Byte

                            ' Each Int16 is narrowed to a Byte with CByte so the buffer can be
                            ' decoded as text.
                            localbytearray = Array.ConvertAll(temp, New Converter(Of Int16, Byte)(Function(x) CByte(x)))

                            ' All bytes of the field, padding included, are decoded as UTF-8, so
                            ' the string length can differ from the byte count when multi-byte
                            ' sequences occur.
                            tablename = System.Text.Encoding.UTF8.GetString(localbytearray, 0, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte)

                            ' If PULISCI_STRINGA with these flags returns anything other than the
                            ' decoded text, the text is marked illegal through to_be.
                            If Not PULISCI_STRINGA(tablename, False, False) = tablename Then
                                to_be = True
                            Else
                                to_be = False
                            End If

                            ' IsolaPartiNomeTabella splits the decoded text into the class's name,
                            ' date and time fields.
                            Call IsolaPartiNomeTabella(tablename, NomeInCalibrazione, DataInCalibrazione, OraInCalibrazione)
                            IllegalNameAndDateField = to_be

                        End If

                        oggetto_NomeEData = OGGETTI_ARRAY(k)
                        HaOggettoNomeEdata = True

                    ' Type-1 objects must be 1, 2 or 4 bytes long; any other length shows message
                    ' 174 with the length and description and ends the load. Str adds a leading
                    ' space, so a length of 3 appears as " 3".
                    Case 1
                        Select Case CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                            Case 1, 2, 4
                            Case Else
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _
                                                       _languageCode, MsgBoxStyle.OkOnly, 174, _
                                                       Str(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte), CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                        End Select
                        ' A row not flagged Assoluto takes its limits from another object:
                        ' indice_correlato becomes the index of the latest object whose tipo
                        ' equals the row's LimitType as recorded in the first pass, 0 when none
                        ' was met, or -1 for LimitType 1.
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            ' Calcola_conv_da_padre derives row 2's conversion for object k, given
                            ' the formula dictionary; it runs only after the first pass has
                            ' covered every object, so values of objects later in the list are
                            ' available too.
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        ' Only types 1 and 9 set MinMaxEditflag on row 2 in this method; other
                        ' types leave it as it is.
                        CType(.riga(2), RigaClass).MinMaxEditflag = True
                        ' Riduci_i_limiti runs for every type-1 object that passed the length
                        ' check, absolute or not, using its width, length, sign and float flag.
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Same handling as type 1 but without the length check.
                    Case 9
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        CType(.riga(2), RigaClass).MinMaxEditflag = True
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Types 7, 67, 2, 62, 4 and 64 convert rows 2 and 3; their counterparts 8, 68,
                    ' 3, 63, 5 and 65 set tipondim 2 and also convert row 4. tipoBP is 2 for 7, 8,
                    ' 67 and 68 and 1 for the rest.
                    Case 7
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Rows are handled in the order 2, 3, 4, each with its own LimitType; the
                    ' first failing conversion ends the load, so later rows of this object and all
                    ' later objects are not processed.
                    Case 8
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Same rows as type 7 but with tipoBP 1; the width already on the object is
                    ' kept.
                    Case 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Type 3 and type 5 are the only types that may also convert row 1, and only
                    ' when ThreeD_type is set.
                    Case 3
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        ' Row 1 is converted only for three-dimensional objects whose row 1 is not
                        ' absolute; unlike rows 2 to 4, its limits are not reduced afterwards.
                        If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).ThreeD_type AndAlso Not CType(.riga(1), RigaClass).Assoluto Then
                            CType(.riga(1), RigaClass).indice_correlato = IndiceOggettoLim(.riga(1).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 1, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If

                    ' Types 4 and 5 force a 2-byte width before converting, so Riduci_i_limiti
                    ' sees BytesSingolaVar 2 whatever the descriptor said; types 2 and 3 keep the
                    ' width already set.
                    Case 4
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 5
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).ThreeD_type AndAlso Not CType(.riga(1), RigaClass).Assoluto Then
                            CType(.riga(1), RigaClass).indice_correlato = IndiceOggettoLim(.riga(1).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 1, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If

                    ' Types 60 and 61 convert only row 3, with widths forced to 1 and 2 bytes
                    ' respectively.
                    Case 60
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 1
                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 61
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Same rows and tipoBP as type 7; no width is forced.
                    Case 67
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Same rows and tipoBP as type 8; no width is forced.
                    Case 68
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Types 62 and 63 match types 2 and 3, except that row 1 is never converted
                    ' for 63.
                    Case 62
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 63
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Types 64 and 65 match 62 and 63 with the width forced to 2 bytes.
                    Case 64
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 65
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(3), RigaClass).Assoluto Then
                            CType(.riga(3), RigaClass).indice_correlato = IndiceOggettoLim(.riga(3).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 3, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(3).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                        If Not CType(.riga(4), RigaClass).Assoluto Then
                            CType(.riga(4), RigaClass).indice_correlato = IndiceOggettoLim(.riga(4).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 4, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(4).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Types 72 to 75 convert only row 2: 72 and 73 force a 1-byte width, 74 and 75
                    ' a 2-byte width, and 73 and 75 set tipondim 2.
                    Case 72
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 74
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 73
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 1
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    Case 75
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipondim = 2
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipoBP = 1
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar = 2
                        If Not CType(.riga(2), RigaClass).Assoluto Then
                            CType(.riga(2), RigaClass).indice_correlato = IndiceOggettoLim(.riga(2).LimitType)
                            If Not Calcola_conv_da_padre(finestra_corrente, k, 2, DictionaryVariabiliConValore, False) Then
                                If Not HideMsg Then Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                                                          MsgBoxStyle.OkOnly, 172, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(_displayColumnIndex + 1))
                                Return False
                            End If
                        End If
                        .riga(2).Riduci_i_limiti(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).BytesSingolaVar, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).Signed, CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FloatValue)

                    ' Every other type, including 51 and 52 produced by the first pass and the
                    ' limit types 12 to 30, gets no conversion here but still has its groups
                    ' remapped below.
                    Case Else

                End Select

                ' Group mapping is repeated for every object, so an object given type 51 or 52 in
                ' the first pass is checked again; it still finds no visible group and is set to
                ' 51 or 52 again from its current length.
                trovato_gruppo = False
                ReDim CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupNList(UBound(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList))

                For j As Integer = 0 To UBound(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList)
                    For i = 1 To num_gruppi
                        If GRUPPI_ARRAY(i).ID_Db = CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupList(j) And GRUPPI_ARRAY(i).GroupISVisible Then
                            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupNList(j) = i
                            trovato_gruppo = True
                            Exit For
                        End If
                    Next
                Next


                ' Types 50 and 10 keep their type even when no group matched.
                If (Not trovato_gruppo) And (Not CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 50) And (Not CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 10) Then
                    ' cambia tipo solo per oggetti che nn sono nuovi oggetti o tag a nessun gruppo
                    If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte > 0 Then
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 51
                    Else
                        CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 52
                    End If
                End If


            End With


        Next k


        ' With no group rows at all, one generic group is made so every object still belongs
        ' somewhere: slot 1 is named and identified by tuttiString, and each object's group list
        ' points to it.
        If num_gruppi = 0 Then
            ' nessun gruppo letto: si crea un gruppo generico che fa riferimento a tutti gli oggetti
            num_gruppi = 1
            If UBound(GRUPPI_ARRAY) < num_gruppi Then
                ReDim Preserve GRUPPI_ARRAY(num_gruppi)
            End If
            InizializzaNomiGruppiSeNonInizializzati()
            ' Name slots 0 to 10 are all filled here, one slot more than the Groups rows fill.
            For j As Integer = 0 To 10
                GRUPPI_ARRAY(num_gruppi).nome(j) = tuttiString
            Next
            GRUPPI_ARRAY(num_gruppi).ID_Db = tuttiString
            ' r becomes a two-slot array whose slot 1 holds group number 1 and slot 0 the default
            ' 0. The same array instance is assigned to every object, so all objects share one
            ' groupNList; a change made through one object shows in all.
            ReDim r(1)
            r(1) = num_gruppi
            For j As Integer = 1 To num_oggetti
                CType(OGGETTI_ARRAY(j), OggettoDescrittoreClass).groupNList = r
            Next
            ' numero_oggetti is set to the whole object count here; the counting loop below
            ' recomputes it for every group.
            GRUPPI_ARRAY(num_gruppi).numero_oggetti = num_oggetti
        End If

        ' From here descr_in_bytes is the descriptor size reported by DimensioneDescrittore, which
        ' is stored and compared with the table size in bytes.
        descr_in_bytes = ECTCalibrationMethods.DimensioneDescrittore(db, descriptor_Coded_name)  ' dimensione descrittore
        BasicCalibrationInfo.num_bytes_descrittore = descr_in_bytes

        ' A descriptor larger than the table makes the table size grow to the descriptor's size,
        ' and the calibration byte array is extended so every descriptor byte has a slot.
        If descr_in_bytes > BasicCalibrationInfo.num_bytes_tabella Then
            If BasicCalibrationInfo.num_bytes_tabella > 0 Then
                ' Message 38 is shown only for a table size above 0 and, unlike the other
                ' messages, is not gated by HideMsg. Str puts a leading space before positive
                ' numbers, so a 100-byte table and a 120-byte descriptor give " ( 100 < 120)".
                Call Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, _
                        MsgBoxStyle.OkOnly, 38, " (" & Str(BasicCalibrationInfo.num_bytes_tabella) & " <" & Str(descr_in_bytes) & ")")
            End If
            ' An upper bound of descr_in_bytes - 1 means descr_in_bytes elements, so 120 gives
            ' indexes 0 to 119; an array already large enough is left alone.
            If UBound(Calibration_0based_Array) < descr_in_bytes - 1 Then ReDim Preserve Calibration_0based_Array(descr_in_bytes - 1)
            BasicCalibrationInfo.num_bytes_tabella = descr_in_bytes
        ElseIf descr_in_bytes < BasicCalibrationInfo.num_bytes_tabella Then

            ' aggiunta oggetto nascosto
            num_oggetti = num_oggetti + 1        ' si lavora con indirizzamento 1 base
            ' A table larger than the descriptor gets one extra object after the last one,
            ' covering the unused tail so the whole table is accounted for.
            If UBound(OGGETTI_ARRAY) < num_oggetti Then
                ReDim Preserve OGGETTI_ARRAY(num_oggetti)
                ' After growing, slots are filled from the top down with new objects until the
                ' first slot that already holds one, so no slot above the last existing object is
                ' left Nothing.
                For cont As Integer = UBound(OGGETTI_ARRAY) To 0 Step -1
                    If Not OGGETTI_ARRAY(cont) Is Nothing Then Exit For
                    OGGETTI_ARRAY(cont) = New OggettoDescrittoreClassFromDatabase
                Next
            Else
                ' The array is already large enough; the slot gets a fresh object, replacing
                ' anything left there by an earlier call.
                OGGETTI_ARRAY(num_oggetti) = New OggettoDescrittoreClassFromDatabase
            End If
            k = num_oggetti
            ' Type 51 keeps the filler out of group counts; its descriptions are all cleared.
            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 51
            For j As Integer = 1 To UBound(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto)
                CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DescrizioneOggetto(j) = ""
            Next
            ' The filler starts right after the descriptor and runs to the end of the table:
            ' descriptor 120 and table 128 give start 120 and length 8.
            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).byte_inizio.QByte = descr_in_bytes
            CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).lunghezza_in_bytes.QByte = BasicCalibrationInfo.num_bytes_tabella - descr_in_bytes

        End If

        ' Each group's object count is rebuilt from the group lists; GroupArrayINTContiene is
        ' given finestra_corrente as well as the group number.
        For i = 1 To num_gruppi
            ' setta numero di oggetti per gruppo
            num_oggetti_ora = 0
            For k = 1 To num_oggetti
                If GroupArrayINTContiene(CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).groupNList, finestra_corrente, i) Then
                    ' Type-51 objects, the filler included, are not counted; type-52 objects are
                    ' counted when their list contains the group.
                    If Not (CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 51) Then num_oggetti_ora = num_oggetti_ora + 1
                End If
            Next
            ' CShort converts the count for numero_oggetti; a count above 32767 would raise an
            ' overflow.
            GRUPPI_ARRAY(i).numero_oggetti = CShort(num_oggetti_ora)

        Next

        'la logica sta nel fatto che se un gruppo non ha sottogruppi visibili e non ha oggetti diretti
        'allora deve essere invisibile
        For i = 1 To num_gruppi
            ' A group with no counted objects is visible only if another group whose ID starts
            ' with its ID plus a dot has objects; otherwise it is hidden. This replaces the
            ' database Visible value, in either direction, for empty groups only.
            If GRUPPI_ARRAY(i).numero_oggetti = 0 Then
                Dim ha_sottogruppi_visibili As Boolean = False
                For j As Integer = 1 To num_gruppi
                    ' With groups ENGINE (0 objects), ENGINE.IDLE (3) and FUEL (0), ENGINE is
                    ' visible because of ENGINE.IDLE and FUEL is hidden. Any depth counts, since
                    ' ENGINE.IDLE.LOW also starts with "ENGINE."; the dot stops ENGINE2 from
                    ' counting as a child of ENGINE.
                    If j <> i AndAlso GRUPPI_ARRAY(j).ID_Db.StartsWith(GRUPPI_ARRAY(i).ID_Db & ".") AndAlso GRUPPI_ARRAY(j).numero_oggetti > 0 Then
                        ha_sottogruppi_visibili = True
                        Exit For
                    End If
                Next
                GRUPPI_ARRAY(i).GroupISVisible = ha_sottogruppi_visibili
            End If
        Next

        ' update factorynamedictionary
        FactoryNameDictionary = New Dictionary(Of String, Integer)
        ' A fresh dictionary maps trimmed factory names to object numbers; empty names are
        ' skipped, and for duplicates the lowest index wins because later ones are not added. A
        ' missing name is replaced by an empty string.
        For k = 1 To num_oggetti
            If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName IsNot Nothing Then
                Dim FNTrimmed As String = CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName.Trim
                If FNTrimmed <> "" AndAlso Not FactoryNameDictionary.ContainsKey(FNTrimmed) Then
                    FactoryNameDictionary.Add(FNTrimmed, k)
                End If
            Else
                CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName = ""

            End If
        Next

        ' update Display Variable Dictionary
        DisplayIdentifierDictionary = New Dictionary(Of String, Integer)
        ' The same rule builds the display identifier dictionary from the current display column;
        ' a missing identifier becomes an empty string in that column only.
        For k = 1 To num_oggetti
            If CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DisplayIdentifierOggetto(_displayColumnIndex + 1) IsNot Nothing Then
                Dim DITrimmed As String = CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DisplayIdentifierOggetto(_displayColumnIndex + 1).Trim
                If DITrimmed <> "" AndAlso Not DisplayIdentifierDictionary.ContainsKey(DITrimmed) Then
                    DisplayIdentifierDictionary.Add(DITrimmed, k)
                End If
            Else
                CType(OGGETTI_ARRAY(k), OggettoDescrittoreClass).DisplayIdentifierOggetto(_displayColumnIndex + 1) = ""
            End If
        Next
        ' descriptorType is set to 1 only once the whole load has succeeded; any earlier return
        ' False leaves it unchanged.
        descriptorType = 1

        ' After a False return above, the shared arrays and counts keep whatever was written
        ' before the failure; this return means every object passed its checks.
        Return True
    End Function
End Class
End Namespace
