' Loads a calibration's objects from a descriptor data set, settles their memory layout and links
' their rows to limit objects, in two passes over one array. LoadCalibrationObjects copies the
' table's objects into Calibration(calIndex).OGGETTI_ARRAY from index 1. A first pass records in
' indiceOggettoLim the last object of each limit type 12 to 30, makes paired types share one
' memory area, computes their values, and puts into the formula-variable dictionary the scaled
' values of type 1 objects named as formula variables. A second pass sets tipondim and tipoBP per
' type and, row by row, links each non-absolute row to the object of its LimitType, rescales it
' with those formula values and reduces its limits. Finally the descriptor's size is set against
' CalibrationSize, growing the data buffer or appending a filler object.
Imports GallaNor
Imports Asap3App

Namespace App.Emulation
Partial Module CalibrationLoader

    ''' <summary>
    ''' Loads the descriptor rows of tableName into Calibration(calIndex) and returns True only if
    ''' every step completes. Any GoTo 3 or any exception skips the final assignment and returns
    ''' False. Calibration(calIndex) is not rolled back on failure: OGGETTI_ARRAY, indiceOggettoLim
    ''' and the row fields keep whatever was written before the failing object.
    ''' </summary>
    Public Function LoadCalibrationObjects(ownerForm As System.Windows.Forms.Form, deviceName As String, descriptorData As System.Data.DataSet, tableName As String, calIndex As Integer) As Boolean
        ' trovato is set False here and again inside the Try, and only the last statement of the
        ' Try sets it True. That is why the jumps of the second pass, which go to 3 without
        ' touching trovato, still give False, and why a jump from the first pass gives the same
        ' result as an exception caught below.
        Dim trovato As Boolean
        ' j and k are shared by both passes. j walks OGGETTI_ARRAY from 1 to objectCount in each
        ' pass and is later reused for the filler object. In the first pass k holds the default
        ' byte length chosen for the current paired type; in the second pass it holds the stored
        ' length of a type 1 object while that length is checked.
        Dim j As Integer, k As Integer
        ' silentAbort chooses, at each failed UpdateRowScaling, between jumping straight to 3 and
        ' first showing error dialog 172 with the object's description to ownerForm. It is set
        ' once here and not changed in this function.
        Dim silentAbort As Boolean = True
        ' lastIndex ends up as objectCount, the last filled slot of OGGETTI_ARRAY, and is read
        ' only at the end, where a filler object goes into lastIndex + 1. The resets here and
        ' inside the Try keep it at 0 until the copy loop has run.
        Dim lastIndex As Integer
        lastIndex = 0

        ' descriptorSize holds the byte size of tableName's descriptor, read with
        ' DimensioneDescrittore only after both passes. It is set against CalibrationSize to
        ' decide whether e4Data grows or a filler object is appended.
        Dim descriptorSize As Integer
        descriptorSize = 0
        trovato = False
        Try
            Dim objectCount As Integer = 0

            objectCount = 0

            ' Reading Calibration(calIndex) this early means a calIndex outside the device's
            ' calibrations throws before anything has been written, so the Catch returns False and
            ' no calibration is changed.
            Dim e4StartAddress As UInt64 = Calibration(calIndex).e4startAddress.ReadOnlyAddressValue()

            trovato = False

            j = 0
            descriptorSize = 0
            lastIndex = 0

            Dim DBIsEncrypted As Boolean = False
            ' Both conditions are evaluated, since this is And rather than AndAlso. The
            ' CalibrationValues table must therefore exist even when databaseIsEncrypted is False;
            ' if it is missing, the Nothing table throws and the Catch returns False. The table
            ' checked here is always CalibrationValues, not tableName.
            If databaseIsEncrypted And descriptorData.Tables("CalibrationValues").Columns.Contains("Open") Then
                ' DBIsEncrypted is True only when the device reports an encrypted database and the
                ' CalibrationValues table has an Open column; either one alone leaves it False.
                ' The flag is handed to RicavaOggettiSenzaBuchi, which reads the objects with it.
                DBIsEncrypted = True
            End If

            Dim DBHasASAPName As Boolean = False
            If descriptorData.Tables("CalibrationValues").Columns.Contains("ASAPNAme") Then
                ' DBHasASAPName only tells RicavaOggettiSenzaBuchi whether the ASAPNAme column
                ' exists; it is handed to that call together with DBIsEncrypted.
                DBHasASAPName = True
            End If

            ' FullObjectArray receives every object read from tableName and is the only source of
            ' OGGETTI_ARRAY. DataOnlyObjectsArray receives a second list from the same call, which
            ' is read only to build a text of names and descriptions.
            Dim FullObjectArray() As GallaNor.OggettoDescrittoreClassFromDatabase
            Dim DataOnlyObjectsArray() As GallaNor.OggettoDescrittoreClassFromDatabase
            ' Both arrays start empty, so if the call below adds nothing, UBound stays -1.
            ReDim FullObjectArray(-1)
            ReDim DataOnlyObjectsArray(-1)
            ' The call fills both arrays using the two flags worked out above. FullObjectArray is
            ' then read from index 1 upward, while DataOnlyObjectsArray is read from index 0, so
            ' the two arrays are indexed differently.
            ECTCalibrationMethods.RicavaOggettiSenzaBuchi(descriptorData, FullObjectArray, DataOnlyObjectsArray, tableName, DBIsEncrypted, DBHasASAPName, "", False)

            ' A UBound of -1 is the empty state left by the ReDim above, so the text is built only
            ' when the call returned at least one data-only object.
            If UBound(DataOnlyObjectsArray) > -1 Then
                Dim st As String = vbCrLf
                ' Each data-only object adds one line, its FactoryName followed by its description
                ' in brackets. The description is taken at 1 + DefaultLanguageId, so a
                ' DefaultLanguageId of 0 reads slot 1 of DescrizioneOggetto and a
                ' DefaultLanguageId of 1 reads slot 2.
                For ik = 0 To UBound(DataOnlyObjectsArray)
                    st &= DataOnlyObjectsArray(ik).FactoryName & " (" & DataOnlyObjectsArray(ik).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId) & ")"
                    st &= vbCrLf
                Next
            End If

            ' Objects live at indexes 1 to UBound, so objectCount is both the count and the last
            ' index. Example: UBound 120 gives objects 1 to 120. With an empty result objectCount
            ' is -1 and neither pass runs.
            objectCount = UBound(FullObjectArray)
            ' ReDim without Preserve discards the previous objects of this calibration; index 0 of
            ' the new array is left Nothing.
            ReDim Calibration(calIndex).OGGETTI_ARRAY(UBound(FullObjectArray))
            ' Objects keep the index they have in FullObjectArray, so OGGETTI_ARRAY(j) and
            ' FullObjectArray(j) describe the same object and both passes use j for it.
            ' FullObjectArray(0) is never read. Example: UBound 3 copies objects 1, 2 and 3 into a
            ' new OGGETTI_ARRAY of bound 3.
            For ik = 1 To UBound(FullObjectArray)
                Calibration(calIndex).OGGETTI_ARRAY(ik) = New OggettoDescrittoreClassFromDatabase
                ' The object created on the line above is replaced here by the Clone result. The
                ' cast throws if Clone returns another type, and the load then returns False.
                Calibration(calIndex).OGGETTI_ARRAY(ik) = CType(FullObjectArray(ik).Clone, OggettoDescrittoreClassFromDatabase)
            Next
            ' lastIndex marks the last filled slot, so a filler object, if needed, goes right
            ' after the loaded objects.
            lastIndex = objectCount

            ' indici only walks the slots of indiceOggettoLim. That array is not resized by this
            ' function, so it keeps the bound it had before the load, and that bound limits which
            ' types and LimitType values the two passes can index.
            Dim indici As Integer

            ' Starts at 1, so slot 0 keeps its old value. The other slots are cleared because they
            ' hold indexes into the OGGETTI_ARRAY that was just rebuilt.
            For indici = 1 To UBound(Calibration(calIndex).indiceOggettoLim)
                Calibration(calIndex).indiceOggettoLim(indici) = 0
            Next

            'Cerchiamo nel database tutte le variabili dette FORMULEx
            Dim VariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent)

            ' The dictionary uses the default string comparer, so keys match case-sensitively: a
            ' type 1 object is read in the first pass only when its FactoryName equals a formula
            ' variable's name character for character, letter case included.
            VariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
            ' The formula variables are collected before the first pass, because type 1 objects in
            ' that pass overwrite the Value of matching entries, and the second pass hands the
            ' dictionary to UpdateRowScaling.
            EvneZa.RicavaVariabiliFormule(descriptorData, VariabiliFormule, tableName)

            ' Set after the reset and never overwritten below, because the first pass records no
            ' index for type 1 objects. A row whose LimitType is 1 therefore gets -1 as
            ' indice_correlato, while a type with no object gets 0.
            Calibration(calIndex).indiceOggettoLim(1) = -1


            ' First pass: records in indiceOggettoLim the last object of each handled type and
            ' aligns each pair of types to one memory area. The pairs are 12 with 22, 13 with 23,
            ' and each of 14 to 20 with the type ten above it. This pass must finish before the
            ' second one, which reads indiceOggettoLim for every row it links.
            For j = 1 To objectCount
                ' Only types 1 and 12 to 30 have a case here. Types 2 to 9 and 50 to 75 pass
                ' through this pass untouched and record no slot, so in the second pass a row
                ' whose LimitType names one of them links to 0, the value of a slot with no
                ' object, as long as indiceOggettoLim reaches that index.
                Select Case Calibration(calIndex).OGGETTI_ARRAY(j).tipo

                    ' For types 12 and 22 the width is fixed at two bytes and the default length
                    ' at 4, whatever the database stored. Example: a lone type 12 stored with
                    ' start 200 and length 2 keeps start 200 and ends up with length 4.
                    Case 12
                        Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                        ' If several objects share a type, the later one overwrites this slot, so
                        ' only the last one is used as a related index. indiceOggettoLim needs an
                        ' upper bound of at least 30 for the types handled here, or the indexing
                        ' throws and the load returns False.
                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j
                        ' Only the second object of a pair to appear takes its partner's start and
                        ' length; the first one sees a zero slot and gets the default length.
                        ' Example: type 22 at index 5 with length 4, then type 12 at index 9, so
                        ' object 9 gets the byte_inizio and length of object 5. If the partner's
                        ' length is 0, only the length is set and the start read from the database
                        ' stays.
                        If Calibration(calIndex).indiceOggettoLim(22) > 0 Then
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(22)).lunghezza_in_bytes.QByte > 0 Then
                                ' The start is copied before the length, both as QByte values of
                                ' the partner, so after these two lines both objects cover the
                                ' same span of bytes. The partner itself is not changed; only the
                                ' later object of the pair moves.
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(22)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(22)).lunghezza_in_bytes.QByte
                            Else
                                ' For types 12 and 22 the default length is 4 bytes, replacing the
                                ' length read from the database.
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 4
                                k = 4
                            End If
                        Else
                            ' With no type 22 recorded so far, this object is the first of its
                            ' pair: it keeps the start from the database and takes length 4. A
                            ' type 22 found later copies these values in its own case.
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 4
                            k = 4
                        End If

                        ' A failed value computation stops the whole load with False; the
                        ' remaining objects are not processed.
                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            ' The jump also skips the second pass and the size check, so
                            ' CalibrationSize and DescriptorSize keep their values from before the
                            ' call, while OGGETTI_ARRAY already holds the newly copied objects.
                            GoTo 3
                        End If


                    Case 22
                        ' Mirror of type 12, with the slot of type 12 as partner.
                        Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j
                        ' Slot 12 holds the last type 12 seen so far in this pass. A type 12 found
                        ' after this object does not change this one; that later object reads slot
                        ' 22 in its own case and copies from this one instead.
                        If Calibration(calIndex).indiceOggettoLim(12) > 0 Then
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(12)).lunghezza_in_bytes.QByte > 0 Then
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(12)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(12)).lunghezza_in_bytes.QByte
                            Else
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 4
                                k = 4
                            End If
                        Else
                            ' A type 22 with no type 12 before it takes length 4 and keeps its
                            ' start, just like a lone type 12.
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 4
                            k = 4
                        End If

                        ' As in every case of this pass, the value is computed only once start and
                        ' length are final for object j. A False here ends the load even when the
                        ' partner object already had its value computed.
                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            GoTo 3
                        End If

                    ' Types 13 and 23 pick width and default length from the stored length.
                    ' Example: a type 13 stored with length 1 gets BytesSingolaVar 1 and k 2, so
                    ' without a partner its length becomes 2; a stored length of 2, 0 or any value
                    ' other than 1 gives BytesSingolaVar 2 and k 4.
                    Case 13
                        'PRINCIPIO BLOCCO MODIFICATO PER ATTRIBUIRE AI VALORI INTERI DI BIT E ESAD
                        'IL GIUSTO NUMERO DI BYTE (solo 1 o 2 BYTE sono previsti)
                        If Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 1 Then
                            Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 1
                            k = 2
                        Else
                            Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                            k = 4
                        End If
                        'FINE BLOCCO MODIFICA PER GESTIONE INTERI DI BIT E ESAD

                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j

                        ' Same pairing as for 12 and 22: the later of 13 and 23 copies start and
                        ' length from the earlier one when that length is above zero.
                        If Calibration(calIndex).indiceOggettoLim(23) > 0 Then
                            ' The later of the pair takes the earlier one's start and length,
                            ' which can differ from the width chosen above. Example: a type 13
                            ' stored with length 1, found after a type 23 of length 4, keeps
                            ' BytesSingolaVar 1 but gets length 4.
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(23)).lunghezza_in_bytes.QByte > 0 Then
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(23)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(23)).lunghezza_in_bytes.QByte
                            Else
                                ' The default length k from above is used: 2 for one-byte values,
                                ' 4 otherwise.
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                            End If
                        Else
                            ' Without a partner the stored length is replaced by k. Example: a
                            ' stored length of 3 is not 1, so k is 4 and the length becomes 4; a
                            ' stored length of 1 becomes 2.
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                        End If

                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            GoTo 3
                        End If

                    ' Type 23 chooses width and k exactly as type 13 does, and uses slot 13 as its
                    ' partner.
                    Case 23
                        'PRINCIPIO BLOCCO MODIFICATO PER ATTRIBUIRE AI VALORI INTERI DI BIT E ESAD
                        'IL GIUSTO NUMERO DI BYTE (solo 1 o 2 BYTE sono previsti)
                        If Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = 1 Then
                            Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 1
                            k = 2
                        Else
                            Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                            k = 4
                        End If
                        'FINE BLOCCO MODIFICA PER GESTIONE INTERI DI BIT E ESAD

                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j

                        ' Example: a type 13 at index 4 stored with length 1 gets length 2 in its
                        ' own case. A type 23 at index 8 stored with length 4 then gets
                        ' BytesSingolaVar 2 from its own stored length, but copies start and
                        ' length 2 from object 4.
                        If Calibration(calIndex).indiceOggettoLim(13) > 0 Then
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(13)).lunghezza_in_bytes.QByte > 0 Then
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(13)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(13)).lunghezza_in_bytes.QByte
                            Else
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                            End If
                        Else
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                        End If
                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            GoTo 3
                        End If

                    ' Each of these types is paired with the type ten above it, so 14 pairs with
                    ' 24 and 20 pairs with 30.
                    Case 14, 15, 16, 17, 18, 19, 20
                        ' Types 14 to 30 always use two-byte values and default length 4 without
                        ' looking at the stored length, so a stored length of 1 is replaced by 4
                        ' unless a partner with a length above zero supplies one.
                        Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                        k = 4


                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j
                        ' tipo + 10 reads the partner slot; for type 17 that is
                        ' indiceOggettoLim(27).
                        If Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo + 10) > 0 Then
                            ' Example: type 25 at index 3 with start 40 and length 8, then type 15
                            ' at index 10: slot 25 holds 3 and its length 8 is above zero, so
                            ' object 10 takes start 40 and length 8.
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo + 10)).lunghezza_in_bytes.QByte > 0 Then
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo + 10)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo + 10)).lunghezza_in_bytes.QByte
                            Else
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                            End If
                        Else
                            ' A type 14 to 20 with no partner of type 24 to 30 recorded yet keeps
                            ' its start and takes length 4.
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                        End If

                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            GoTo 3
                        End If


                    ' Types 24 to 30 mirror 14 to 20 with the same width and default length, the
                    ' partner being ten below. Example: type 26 at index 2 and type 16 at index 9,
                    ' both stored with length 2: object 2 finds slot 16 empty and gets length 4,
                    ' then object 9 copies start and length 4 from object 2.
                    Case 24, 25, 26, 27, 28, 29, 30
                        Calibration(calIndex).OGGETTI_ARRAY(j).BytesSingolaVar = 2
                        k = 4

                        Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo) = j
                        ' tipo - 10 reads the partner slot; for type 27 that is
                        ' indiceOggettoLim(17).
                        If Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo - 10) > 0 Then
                            If Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo - 10)).lunghezza_in_bytes.QByte > 0 Then
                                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo - 10)).byte_inizio.QByte
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).OGGETTI_ARRAY(Calibration(calIndex).indiceOggettoLim(Calibration(calIndex).OGGETTI_ARRAY(j).tipo - 10)).lunghezza_in_bytes.QByte
                            Else
                                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                            End If
                        Else
                            Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = k
                        End If
                        If Not ComputeCalibrationValue(calIndex, j, deviceName, Calibration(calIndex).e4Data) Then
                            trovato = False
                            GoTo 3
                        End If

                    ' Only type 1 objects whose FactoryName is one of the formula variables are
                    ' read here; other type 1 objects are handled only in the second pass.
                    Case 1
                        If VariabiliFormule.ContainsKey(Calibration(calIndex).OGGETTI_ARRAY(j).FactoryName) Then
                            'Modificherò direttamente il contenuto di questo elemento della struttura dati
                            'Quindi lo recupero letto dalla e2prom, lo scalo e lo inserico nel valore del relativo elemento della struttura dati
                            Dim ar(3) As Byte
                            ' ar holds four bytes, the width that BitConverter.ToUInt32 reads from
                            ' offset 0; any byte not written stays 0.
                            ReadDescriptorBytes(Calibration(calIndex).e4Data, Calibration(calIndex).OGGETTI_ARRAY(j), ar, deviceName)

                            ' BitConverter uses the host byte order, so on a little-endian machine
                            ' ar(0) is the lowest byte. Example: bytes 10, 1, 0, 0 give 266.
                            Dim NuovoValore As UInt32 = BitConverter.ToUInt32(ar, 0)
                            Dim NuovoValoreScalato As Double

                            ' Row 2's scaling turns the raw integer into a value using the
                            ' object's width and Signed flag; the second pass may rescale that
                            ' same row again if it is not absolute.
                            With Calibration(calIndex).OGGETTI_ARRAY(j)
                                ' Widths of 2 or more pass the raw 32-bit value. A one-byte width
                                ' passes only a Byte, so the raw value must fit in 0 to 255.
                                If .BytesSingolaVar >= 2 Then
                                    ' Example: with BytesSingolaVar 2 and bytes 10, 1, 0, 0, the
                                    ' raw 266 is passed whole to BintoingDouble_X together with
                                    ' the width and the Signed flag, and its result becomes the
                                    ' variable's value.
                                    NuovoValoreScalato = .riga(2).Scaling.BintoingDouble_X(NuovoValore, .BytesSingolaVar, .Signed)
                                Else
                                    ' CByte throws when the raw value is above 255, for example
                                    ' bytes 0, 1, 0, 0, which give 256; the Catch then returns
                                    ' False and no later object is processed.
                                    Dim nuovoValorebyte As Byte = CByte(NuovoValore)
                                    NuovoValoreScalato = .riga(2).Scaling.BintoingDouble_X(nuovoValorebyte, .BytesSingolaVar, .Signed)
                                End If
                            End With

                            ' The dictionary now holds the scaled value read from memory, negative
                            ' or fractional as it is, and the second pass uses it when rows are
                            ' rescaled.
                            VariabiliFormule(Calibration(calIndex).OGGETTI_ARRAY(j).FactoryName).Value = NuovoValoreScalato
                        End If
                End Select
            Next j

            ' Second pass: per type, sets tipondim and tipoBP, links each non-absolute row to the
            ' object recorded for its LimitType, rescales it and reduces its limits. Types 50, 6,
            ' 66, 69, 70 and 71, and any type not listed, are left as loaded.
            For j = 1 To objectCount

                ' With makes every dotted field below refer to OGGETTI_ARRAY(j); calls that take
                ' calIndex and j, such as UpdateRowScaling, reach the same object through the
                ' array.
                With Calibration(calIndex).OGGETTI_ARRAY(j)

                    ' Each case names the rows it handles. A row it does not handle keeps the
                    ' indice_correlato, scaling and limits it was loaded with, and an object whose
                    ' type has no case here keeps even tipondim and tipoBP as loaded.
                    Select Case .tipo
                        ' Type 50 objects are left as loaded in both passes: no slot, no width, no
                        ' row work.
                        Case 50

                        Case 1
                            ' Type 1 objects must be 1, 2 or 4 bytes long; any other length, 0
                            ' included, ends the load with False.
                            k = .lunghezza_in_bytes.QByte
                            ' Example: a stored length of 3 fails all three tests and jumps to 3;
                            ' lengths 1, 2 and 4 each stop at one of the tests and go on to the
                            ' row steps.
                            If k <> 1 Then
                                If k <> 2 Then
                                    If k <> 4 Then
                                        ' This jump comes before any row of the object is linked
                                        ' or rescaled, so the object keeps what the first pass
                                        ' left, and every later object keeps its loaded rows.
                                        GoTo 3
                                    End If
                                End If
                            End If

                            ' Absolute rows skip the link and the rescaling; the limit reduction
                            ' below still runs for them.
                            If Not .riga(2).Assoluto Then
                                ' If no object of this LimitType was recorded, the slot is 0 after
                                ' the reset, or -1 for LimitType 1.
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                ' UpdateRowScaling receives the formula values set by the first
                                ' pass. A failure here always ends the load with False.
                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            ' Only types 1 and 9 set MinMaxEditflag; the other types leave it as
                            ' loaded.
                            .riga(2).MinMaxEditflag = True
                            ' Runs after the rescaling above, so it works on the updated row.
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)


                        ' Type 9 follows type 1's row 2 steps but without the length check, so any
                        ' stored length, 0 included, goes on to the link, the flag and the
                        ' reduction.
                        Case 9
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).MinMaxEditflag = True
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Types 7 and 67 get the same handling of rows 2 and 3; types 8 and 68
                        ' likewise handle rows 2 to 4.
                        Case 7
                            ' Types 7, 8, 67 and 68 are the only ones given tipoBP 2; every other
                            ' type set in this pass gets tipoBP 1.
                            .tipondim = 1
                            .tipoBP = 2

                            ' Rows are taken one at a time: link, rescale, reduce, then the next
                            ' row. Each row looks up its own LimitType, so rows 2 and 3 of one
                            ' object may link to different objects, or to -1 and 0 when their
                            ' types have no recorded object.
                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            ' Each row is linked and reduced on its own; a failure on row 3 leaves
                            ' row 2 already rescaled.
                            If Not .riga(3).Assoluto Then
                                ' A LimitType beyond the bounds of indiceOggettoLim throws on this
                                ' read, and the Catch turns it into False, the same result as a
                                ' failed rescaling.
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            ' Row 3 is reduced whether or not it is absolute, with the object's
                            ' width, length, Signed and FloatValue, the same arguments row 2
                            ' received.
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 8 repeats type 7 with tipondim 2 and one more row, row 4, handled
                        ' in the same link, rescale, reduce order.
                        Case 8
                            ' tipondim is 2 for types 3, 5, 8, 63, 65, 68, 73 and 75, and 1 for
                            ' the other types set here. Most tipondim 2 types also handle row 4,
                            ' but 73 and 75 handle row 2 only.
                            .tipondim = 2
                            .tipoBP = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            ' No type in this pass goes beyond row 4; row 1 is reached only by
                            ' types 3 and 5.
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 2 handles rows 2 and 3; type 3 adds row 4 and, for ThreeD_type
                        ' objects, row 1.
                        Case 2
                            ' Types 2 and 62 set the same fields and rows: tipondim 1, tipoBP 1,
                            ' rows 2 and 3, with BytesSingolaVar kept as the database gave it.
                            .tipondim = 1
                            .tipoBP = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 3 sets tipondim 2 and tipoBP 1 and keeps BytesSingolaVar as loaded,
                        ' unlike type 5, which forces it to 2 before handling the same rows.
                        Case 3
                            .tipondim = 2
                            .tipoBP = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            ' Row 4 is reduced before row 1 is looked at, so for a ThreeD_type
                            ' object the order is rows 2, 3, 4, then 1.
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            ' Row 1 is handled only for ThreeD_type objects and gets no limit
                            ' reduction.
                            If .ThreeD_type AndAlso Not .riga(1).Assoluto Then
                                .riga(1).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(1).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 1, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If

                        ' Types 4 and 5 force BytesSingolaVar to 2 before any row is processed, so
                        ' the reductions below use two-byte values whatever the database held.
                        Case 4
                            ' Type 64 sets the same fields and rows as type 4. Type 65 matches
                            ' type 5 except for row 1, which type 65 never handles.
                            .tipondim = 1
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 5 follows type 3 row by row, rows 2, 3 and 4 and then row 1 for
                        ' ThreeD_type objects, with BytesSingolaVar forced to 2.
                        Case 5
                            .tipondim = 2
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            ' AndAlso tests ThreeD_type first, so riga(1).Assoluto is read only
                            ' for ThreeD_type objects.
                            If .ThreeD_type AndAlso Not .riga(1).Assoluto Then
                                .riga(1).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(1).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 1, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If

                        ' Types 60 and 61 process only row 3, leaving row 2 as loaded; 60 forces
                        ' one-byte values and 61 two-byte values.
                        Case 60
                            .tipondim = 1
                            .tipoBP = 1
                            ' Example: a type 60 stored with BytesSingolaVar 2 has row 3 reduced
                            ' as a one-byte value, since the width is set before the row steps.
                            .BytesSingolaVar = 1

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 61 matches type 60 in every step except the width, which is 2.
                        Case 61
                            .tipondim = 1
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Neither 7 nor 67 changes BytesSingolaVar, so their reductions use the
                        ' width from the database.
                        Case 67
                            .tipondim = 1
                            .tipoBP = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 68 repeats type 8: tipondim 2, tipoBP 2 and rows 2 to 4, with
                        ' BytesSingolaVar as loaded.
                        Case 68
                            .tipondim = 2
                            .tipoBP = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Types 62 and 63 keep the BytesSingolaVar from the database, unlike 64
                        ' and 65, which force 2.
                        Case 62
                            .tipondim = 1
                            .tipoBP = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 63 handles the same rows 2 to 4 as type 3 but never row 1, whatever
                        ' ThreeD_type holds.
                        Case 63
                            .tipondim = 2
                            .tipoBP = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Example: a type 64 stored with BytesSingolaVar 1 has rows 2 and 3
                        ' reduced with width 2.
                        Case 64
                            .tipondim = 1
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 65 handles rows 2 to 4 with width 2; for a ThreeD_type object of
                        ' this type row 1 stays as loaded, where type 5 would rescale it.
                        Case 65
                            .tipondim = 2
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(3).Assoluto Then
                                .riga(3).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(3).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 3, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                            If Not .riga(4).Assoluto Then
                                .riga(4).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(4).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 4, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Types 72 to 75 process only row 2; 72 and 73 force one-byte values,
                        ' while 74 and 75 force two-byte values.
                        Case 72
                            ' Type 72 forces one-byte values, so the reduction of row 2 uses width
                            ' 1 whatever width the database held.
                            .tipondim = 1
                            .tipoBP = 1
                            .BytesSingolaVar = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Cases are matched by value, so 74 standing before 73 changes nothing; 74
                        ' differs from 72 only in width 2.
                        Case 74
                            .tipondim = 1
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Type 73 gets tipondim 2 but, unlike the other tipondim 2 types except
                        ' 75, handles no row beyond row 2.
                        Case 73
                            .tipondim = 2
                            .tipoBP = 1
                            .BytesSingolaVar = 1

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' Example: a type 75 stored with width 1 has row 2 reduced with width 2
                        ' and the length it was loaded with.
                        Case 75
                            .tipondim = 2
                            .tipoBP = 1
                            .BytesSingolaVar = 2

                            If Not .riga(2).Assoluto Then
                                .riga(2).indice_correlato = Calibration(calIndex).indiceOggettoLim(.riga(2).LimitType)

                                If Not UpdateRowScaling(calIndex, j, 2, VariabiliFormule, False) Then
                                    If silentAbort Then
                                        GoTo 3
                                    End If
                                    Dim StrMsg As String() = {Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(1 + Asap3MainModule.DefaultLanguageId)}
                                    'Messaggio Errore
                                    Call DialogHelpers.MessageDialog.ShowErrorDialog(ownerForm, Asap3MainModule.MenuDataSet, Asap3MainModule.CommonMenuDataSet, Asap3MainModule.LanguageCode, MsgBoxStyle.OkOnly, 172, StrMsg)
                                    GoTo 3
                                End If
                            End If
                            .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                        ' These types, like 50, are left as loaded.
                        Case 6, 66, 69, 70, 71
                    End Select
                End With

            Next j
            ' DimensioneDescrittore works from descriptorData and tableName alone; nothing
            ' computed by the two passes is passed to it.
            descriptorSize = ECTCalibrationMethods.DimensioneDescrittore(descriptorData, tableName)

            ' DescriptorSize is stored before the comparison, so it keeps the table's size even
            ' when CalibrationSize is changed below.
            Calibration(calIndex).DescriptorSize = descriptorSize

            ' A larger descriptor grows the data buffer to hold it. A smaller descriptor gets a
            ' filler object that covers the bytes past its end. Equal sizes change nothing.
            If descriptorSize > Calibration(calIndex).CalibrationSize Then
                ' UBound is the size minus 1, so a descriptor of 4096 bytes needs UBound 4095.
                ' ReDim Preserve keeps the existing bytes and zeroes the new ones; a buffer that
                ' is already long enough is left as is.
                If UBound(Calibration(calIndex).e4Data) < (descriptorSize - 1) Then
                    ' Example: e4Data with UBound 3999 and descriptorSize 4096 grows to UBound
                    ' 4095, keeping bytes 0 to 3999 and adding 96 zero bytes.
                    ReDim Preserve Calibration(calIndex).e4Data(descriptorSize - 1)
                End If
                ' CalibrationSize never shrinks here; a smaller descriptor is padded instead.
                Calibration(calIndex).CalibrationSize = descriptorSize
            ElseIf descriptorSize < Calibration(calIndex).CalibrationSize Then
                ' The filler goes in the slot right after the last loaded object, and ReDim
                ' Preserve keeps the objects before it. With no loaded objects lastIndex was -1,
                ' so the filler lands at index 0.
                lastIndex += 1
                ' Example: 120 loaded objects give lastIndex 121, and the array grows from bound
                ' 120 to 121, the new slot staying empty until the next line fills it.
                ReDim Preserve Calibration(calIndex).OGGETTI_ARRAY(lastIndex)
                Calibration(calIndex).OGGETTI_ARRAY(lastIndex) = New OggettoDescrittoreClassFromDatabase
                ' j is reused from the passes to point at the filler for the lines below; both
                ' loops are over, so no loop reads it again.
                j = lastIndex
                ' Type 51 marks the filler; neither pass above handles it, since it is added
                ' afterwards.
                Calibration(calIndex).OGGETTI_ARRAY(j).tipo = 51
                ' Descriptions are emptied from index 1; index 0 keeps whatever the new object
                ' holds.
                For TI = 1 To UBound(Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto)
                    Calibration(calIndex).OGGETTI_ARRAY(j).DescrizioneOggetto(TI) = ""
                Next TI
                ' The filler starts at the first byte past the descriptor, since the descriptor
                ' fills bytes 0 to descriptorSize - 1.
                Calibration(calIndex).OGGETTI_ARRAY(j).byte_inizio.QByte = descriptorSize
                ' The filler spans from the end of the descriptor to the end of the calibration.
                ' Example: CalibrationSize 4096 and descriptorSize 4000 give a filler at 4000 that
                ' is 96 bytes long.
                Calibration(calIndex).OGGETTI_ARRAY(j).lunghezza_in_bytes.QByte = Calibration(calIndex).CalibrationSize - descriptorSize

            End If

            ' Reached only when no step jumped to 3 and nothing threw.
            trovato = True
3:
        Catch
            ' Any exception from the steps above ends here, such as a missing table, an index out
            ' of range, a failed cast or an overflow in CByte. No message is shown, and whatever
            ' was written before the exception stays.
            trovato = False
        End Try
        ' The caller cannot tell a jump to 3 from a caught exception; both give False.
        Return trovato
    End Function


End Module
End Namespace
