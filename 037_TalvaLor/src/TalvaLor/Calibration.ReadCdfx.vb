' Reads a CDFX calibration, held as XML in a byte buffer, and writes the values, axis points and
' change history of each recognised variable into this Calibration's binary buffer and history
' array. Control first makes sure a descriptor is chosen and loaded from the database, optionally
' clears the buffer and histories, then walks MSRSW, SW-SYSTEMS, SW-INSTANCE-SPEC,
' SW-INSTANCE-TREE and each SW-INSTANCE. Each instance's short name is matched against
' OGGETTI_ARRAY using the chosen key field, while matches under all three key fields are tallied.
' At the end the history array is sized to OGGETTI_ARRAY, and if another key field would match
' more names, the user may pick it and the whole read restarts.
Imports System.ComponentModel
Imports System.IO
Imports LandaVik
Imports LandaVik.LorneNex
Imports GallaNor
Imports ECTDbClassLibrary.ClassDB
Imports TorriRix
Imports IxneLor
Namespace TalvaLor
Partial Public Class Calibration

    'Calibration MODULE FILE


    '    CDFX CALIBRATION DESCRIPTION

    ''' <summary>
    ''' Legge la lista dei valori contenuti in un file CDFX e li assegna al buffer binario della calibrazione.
    ''' </summary>
    ''' <param name="on_Line_mode">
    ''' modalita' on line, passata alla lettura del descrittore
    ''' </param>
    ''' <param name="silent_mode">
    ''' serve a filtrare eventuali messaggi di warning
    ''' </param>
    Public Function ReadCdfx(ByVal on_Line_mode As Boolean, ByVal silent_mode As Boolean _
                         , ByVal parentform As Form _
                         , ByVal tuttiString As String _
                         , ByVal finestra As Integer _
                         , ByVal db As DataSet _
                         , ByVal readableOriginalCalibrationBuffer As Byte() _
                         , ByVal reset As Boolean _
                         , ByVal CDFXKeyFiled As KeyFieldEnum _
                         , ByRef variablecount As Integer _
                         , ByRef variablecount_InCDFXFile As Integer _
                         , ByRef variablecount_FactoryName As Integer _
                         , ByRef variablecount_DisplayName As Integer _
                         , ByRef variablecount_ASAPName As Integer) As Boolean

' Restart point used when the user picks a different key field, so every counter is cleared again
' before the next pass.
Rileggi:
        variablecount_InCDFXFile = 0
        variablecount_FactoryName = 0
        variablecount_DisplayName = 0
        variablecount_ASAPName = 0
        variablecount = 0

        Dim test_descrip_load_ok As Boolean
        Dim Records() As DataRow

        '       CDFX CALIBRATION DESCRIPTION
        If descriptorName = "" Then
            ' With no descriptor chosen yet, the candidates come from the database for the current
            ' descriptor category. None shows message 260, one is taken directly, and several are
            ' offered for selection.
            Dim risultati As New List(Of String)
            GetDescriptorListOfTheSelectedCategory(db, _descriptorCategory, risultati)
            If risultati.Count = 0 Then
                Dim myStrings() As String = New String() {""}
                Filtered_Gestione_MsgBox(silent_mode, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.OkOnly, 260, myStrings)
            ElseIf risultati.Count = 1 Then
                descriptorName = risultati.Item(0)
            Else
                descriptorName = SelectDescriptor(parentform, risultati)
            End If
            ' Still empty here when there were no candidates or the selection was cancelled, so
            ' the read stops before anything is touched.
            If descriptorName = "" Then
                Return False
            End If
        End If


        ' The descriptor ID is looked up as a DataTable filter string, with single quotes doubled
        ' so a name such as A'B becomes 'A''B' and does not end the literal early.
        Records = db.Tables("CalibrationTypes").Select("ID = '" & DesNormalizzaNomeC(descriptorName).Replace("'", "''") & "'")
        If Records.Length > 0 Then
            Dim oldaddress As String = CStr(Records(0).Item("Address"))
            ' When no CalibrationTypes row matches, this call is skipped and test_descrip_load_ok
            ' keeps its default False, so the check below returns False.
            test_descrip_load_ok = Leggi_descrittore_dtb(on_Line_mode _
                                                         , silent_mode _
                                                         , parentform _
                                                         , tuttiString _
                                                         , db _
                                                         , DesNormalizzaNomeC(descriptorName) _
                                                         , finestra _
                                                         , False)
        End If


        If Not test_descrip_load_ok Then
            Return False
        End If


        ' On reset the buffer is reallocated at the descriptor's byte size, with indices 0 to
        ' num_bytes_descrittore - 1 all zero. Values the file does not supply therefore stay zero.
        If reset Then
            ReDim Calibration_0based_Array(0 To BasicCalibrationInfo.num_bytes_descrittore - 1)

            ' Resizes the histories to 1000 slots and fills every one with an empty history,
            ' discarding what was there before. Later code can then index them without meeting
            ' Nothing.
            ReDim Preserve historys(0 To 999)
            For i As Integer = 0 To historys.Length - 1
                historys(i) = New CalibrationHistoryClass
            Next

        End If


        ' The incoming bytes are wrapped in a stream and rewound so XmlDocument.Load reads from
        ' the first byte.
        Dim inputStream As New System.IO.MemoryStream(readableOriginalCalibrationBuffer)
        inputStream.Flush()
        inputStream.Position = 0
        Dim xmlDoc As New System.Xml.XmlDocument
        ' With no resolver, DTDs or external entities referenced by the file are not fetched while
        ' loading.
        xmlDoc.XmlResolver = Nothing

        ' Malformed XML returns False. If reset was requested, the buffer and histories have
        ' already been cleared by then.
        Try
            xmlDoc.Load(inputStream)
            inputStream.Close()
        Catch ex As Exception
            inputStream.Close()
            Return False
        End Try


        ' An absolute path from the document root, so it matches only when the root element is
        ' MSRSW. Otherwise the loops do nothing, every count stays 0, the check at the end is
        ' false and the function returns True.
        Dim nodes As System.Xml.XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/MSRSW")


        For Each xmlchild1 As System.Xml.XmlNode In nodes
            For Each xmlchild2 As System.Xml.XmlNode In xmlchild1.ChildNodes
                ' SHORT-NAME and CATEGORY at this level are recognised but ignored. Only
                ' SW-SYSTEMS leads to any data.
                Select Case xmlchild2.Name
                    Case "SHORT-NAME"

                    Case "CATEGORY"

                    Case "SW-SYSTEMS"
                        ' non gestisce/non usa l'attributo selezionato
                        ' e visualizza solo lo short name di ogni software-system


                        ' se e' l'unico lo prende
                        ' se sono piu' di uno ne presenta la List of the values per chiederne la selezione

                        Dim index_software_systems As Integer = 0


                        ' With exactly one SW-SYSTEM, index 0 is used without asking. With
                        ' several, the user picks one from a list dialog.
                        If xmlchild2.ChildNodes.Count > 1 Then
                            Dim frm1 As FrmListaStringhePlain = New FrmListaStringhePlain

                            IxneLor.FormAndControlModule.Carico_lingua_form(_languageDataSet, _languageCode, frm1, "frmListaStringhePlain", False)

                            frm1.SearchVisible = False
                            frm1.My_MultiSelectFlag = False
                            frm1.My_RecordsCount = 0
                            frm1.My_Record = Nothing
                            frm1.My_List = New DataTable
                            frm1.My_Rowfilter = ""
                            ' The hidden Index column records each system's position among the
                            ' SW-SYSTEMS children, so the chosen row can be mapped back to the XML
                            ' node.
                            frm1.My_List.Columns.Add(AggiungiCampo("Index", FieldTypes.FldINTEGER))
                            frm1.My_List.Columns.Add(AggiungiCampo("System", FieldTypes.FldTESTO))
                            frm1.My_List.Columns().Item(0).Caption = ""
                            frm1.My_List.Columns().Item(1).Caption = "System"

                            frm1.Text = GallaNor.EvneZa.GetMenuItem(_languageDataSet, "frmWinEditor", _languageCode, "CDFXSYSTEMOPTIONS")

                            For index_software_systems = 0 To xmlchild2.ChildNodes.Count - 1

                                ' Only the first SHORT-NAME of each system adds a row, and a
                                ' system without one is not listed. Each row still carries its
                                ' real child position.
                                For Each xmlchild3 As System.Xml.XmlNode In xmlchild2.ChildNodes(index_software_systems).ChildNodes
                                    Select Case xmlchild3.Name
                                        Case "SHORT-NAME"
                                            Dim line1 = frm1.My_List.NewRow
                                            line1.Item("Index") = index_software_systems
                                            line1.Item("System") = xmlchild3.InnerText
                                            frm1.My_List.Rows.Add(line1)
                                            Exit For
                                    End Select
                                Next
                            Next
                            ' A one-row, two-column array: the System column is both the column
                            ' shown and its heading.
                            frm1.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                            frm1.My_ColumnNamesToShowInTheVariableList(0, 0) = "System"
                            frm1.My_ColumnNamesToShowInTheVariableList(0, 1) = "System"
                            frm1.CaricaValori()

                            ' The previous dialog flag is saved and restored rather than set to
                            ' False, so an outer dialog that was already open keeps the flag set.
                            Dim old_MODAL As Boolean = _isDialogOpen
                            _isDialogOpen = True
                            frm1.ShowDialog(parentform)
                            _isDialogOpen = old_MODAL

                            ' No selected record means the dialog was closed without a choice, so
                            ' the read is abandoned.
                            If frm1.My_Record Is Nothing Then
                                frm1.Dispose()
                                Return False
                            End If
                            ' Converts the stored Index back to the child position used at the
                            ' next step. For example, choosing the second listed system gives 1,
                            ' provided the first system had a SHORT-NAME.
                            index_software_systems = Val(frm1.My_Record(0).Item("Index"))
                            frm1.Dispose()
                        End If



                        ' Only the chosen system is walked. Any other SW-SYSTEMS are never read.
                        For Each xmlchild3 As System.Xml.XmlNode In xmlchild2.ChildNodes(index_software_systems).ChildNodes
                            Select Case xmlchild3.Name

                                Case "SHORT-NAME"

                                Case "SW-INSTANCE-SPEC"

                                    For Each xmlchild4 As System.Xml.XmlNode In xmlchild3.ChildNodes

                                        Select Case xmlchild4.Name
                                            Case "SW-INSTANCE-TREE"

                                                For Each xmlchild5 As System.Xml.XmlNode In xmlchild4.ChildNodes

                                                    Select Case xmlchild5.Name

                                                        Case "SHORT-NAME"

                                                        Case "CATEGORY"

                                                        ' The origin block is scanned, but its SYMBOLIC-FILE
                                                        ' and DATA-FILE entries are not used.
                                                        Case "SW-INSTANCE-TREE-ORIGIN"
                                                            For Each xmlchild6 As System.Xml.XmlNode In xmlchild5.ChildNodes

                                                                Select Case xmlchild6.Name

                                                                    Case "SYMBOLIC-FILE"

                                                                    Case "DATA-FILE"

                                                                        ' solo il caso di un SW-INSTANCE alla volta e' implementato

                                                                End Select
                                                            Next

                                                        ' Each SW-INSTANCE is one variable. Its locals are
                                                        ' declared inside this case, so index_obj starts at
                                                        ' 0 for each instance, and 0 means not matched.
                                                        Case "SW-INSTANCE"

                                                            ' for each variable in the cdfx file

                                                            Dim variable_short_name As String = ""

                                                            Dim index_variable As Integer = 0
                                                            Dim index_obj As Integer = 0
                                                            Dim index_obj_in_CDFXFile As Integer = 0

                                                            For Each xmlchild6 As System.Xml.XmlNode In xmlchild5.ChildNodes

                                                                Select Case xmlchild6.Name

                                                                    Case "SHORT-NAME"
                                                                        ' The short name is trimmed, and the candidate
                                                                        ' fields are trimmed too, so surrounding spaces on
                                                                        ' either side do not stop a match.
                                                                        variable_short_name = xmlchild6.InnerText.Trim
                                                                        variablecount_InCDFXFile += 1
                                                                        ' The search starts at 1, so element 0 of
                                                                        ' OGGETTI_ARRAY is never a candidate. This lets
                                                                        ' index_obj = 0 serve as the not-found marker.
                                                                        For index_obj_in_CDFXFile = 1 To UBound(OGGETTI_ARRAY)
                                                                            ' The chosen key field decides which identifier is
                                                                            ' compared. The first matching object wins, and the
                                                                            ' GoTo leaves the loop at once. For example, with
                                                                            ' ASAPName as key and object 5 matching, index_obj
                                                                            ' becomes 5 and variablecount rises by 1.
                                                                            Select Case CDFXKeyFiled
                                                                                Case KeyFieldEnum.FactoryName
                                                                                    If OGGETTI_ARRAY(index_obj_in_CDFXFile).FactoryName.Trim = variable_short_name Then
                                                                                        index_obj = index_obj_in_CDFXFile
                                                                                        variablecount += 1
                                                                                        GoTo trovato_nomevariabileincdfx
                                                                                    End If
                                                                                Case KeyFieldEnum.DisplayName
                                                                                    If OGGETTI_ARRAY(index_obj_in_CDFXFile).DisplayIdentifierOggetto(_displayColumnIndex + 1).Trim = variable_short_name Then
                                                                                        index_obj = index_obj_in_CDFXFile
                                                                                        variablecount += 1
                                                                                        GoTo trovato_nomevariabileincdfx
                                                                                    End If
                                                                                Case KeyFieldEnum.ASAPName
                                                                                    If OGGETTI_ARRAY(index_obj_in_CDFXFile).ASAPName.Trim = variable_short_name Then
                                                                                        index_obj = index_obj_in_CDFXFile
                                                                                        variablecount += 1
                                                                                        GoTo trovato_nomevariabileincdfx
                                                                                    End If
                                                                            End Select

                                                                        Next
' Reached after a match or after the loop ends with no match. In the second case index_obj stays
' 0, so this variable's values are skipped.
trovato_nomevariabileincdfx:

                                                                        ' These three searches count, whatever the chosen
                                                                        ' key, whether the name would match under
                                                                        ' FactoryName, DisplayName and ASAPName. Each adds
                                                                        ' at most 1 per variable because of Exit For, and
                                                                        ' the totals feed the key-field check at the end.
                                                                        For index_obj_in_CDFXFile = 1 To UBound(OGGETTI_ARRAY)
                                                                            If OGGETTI_ARRAY(index_obj_in_CDFXFile).FactoryName.Trim = variable_short_name Then
                                                                                variablecount_FactoryName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next

                                                                        For index_obj_in_CDFXFile = 1 To UBound(OGGETTI_ARRAY)
                                                                            If OGGETTI_ARRAY(index_obj_in_CDFXFile).DisplayIdentifierOggetto(_displayColumnIndex + 1).Trim = variable_short_name Then
                                                                                variablecount_DisplayName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next

                                                                        For index_obj_in_CDFXFile = 1 To UBound(OGGETTI_ARRAY)
                                                                            If OGGETTI_ARRAY(index_obj_in_CDFXFile).ASAPName.Trim = variable_short_name Then
                                                                                variablecount_ASAPName += 1
                                                                                Exit For
                                                                            End If
                                                                        Next

                                                                    Case "CATEGORY" ' solo comment nello short name

                                                                        ' The category text is read but not used for
                                                                        ' anything.
                                                                        Dim variable_sw_instance_category = xmlchild6.InnerText

                                                                    Case "SW-VALUE-CONT"
                                                                        ' Values are written only for a matched object, so
                                                                        ' variables unknown to the descriptor are skipped
                                                                        ' without error.
                                                                        If index_obj > 0 Then
                                                                            Dim offset = OffsetValori(OGGETTI_ARRAY(index_obj))
                                                                            ' Value data is written with index 2, or with index
                                                                            ' 3 when the object type is a shared-axis array.
                                                                            ' This index is passed straight to the
                                                                            ' byte-assignment routine.
                                                                            Dim v_index As Integer = 2
                                                                            If ECTCalibrationMethods.ArrayIsSharedAxis(OGGETTI_ARRAY(index_obj).tipo) Then v_index = 3
                                                                            For Each xmlchild8 As System.Xml.XmlNode In xmlchild6.ChildNodes
                                                                                Select Case xmlchild8.Name
                                                                                    Case "SW-VALUES-PHYS" 'Valore della Variabile
                                                                                        ' The offset is recomputed from the object at the
                                                                                        ' start of each SW-VALUES-PHYS block. Every V in
                                                                                        ' that block is then passed the same offset
                                                                                        ' variable.
                                                                                        offset = OffsetValori(OGGETTI_ARRAY(index_obj))
                                                                                        For Each xmlchild9 As System.Xml.XmlNode In xmlchild8.ChildNodes
                                                                                            Select Case xmlchild9.Name
                                                                                                Case "V" ' valore singolo
                                                                                                    ' A single numeric value is converted and stored in
                                                                                                    ' the binary buffer through the object's
                                                                                                    ' description.
                                                                                                    DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, OGGETTI_ARRAY(index_obj), v_index, offset, variable_short_name, xmlchild9.InnerText, Calibration_0based_Array)

                                                                                                Case "VT" ' valore stringa
                                                                                                    ' A text value goes through the string routine,
                                                                                                    ' which receives neither v_index nor offset.
                                                                                                    DaNomeVariabileEValoreStringaAssegnaByteInBufferBinario(finestra, OGGETTI_ARRAY(index_obj), variable_short_name, xmlchild9.InnerText, Calibration_0based_Array)

                                                                                                ' Array values are V children inside VG. LABEL
                                                                                                ' entries are skipped, and each V is stored with the
                                                                                                ' same v_index and offset.
                                                                                                Case "VG"  ' array
                                                                                                    For Each xmlchild10 As System.Xml.XmlNode In xmlchild9.ChildNodes
                                                                                                        Select Case xmlchild10.Name
                                                                                                            Case "LABEL"
                                                                                                            Case "V"
                                                                                                                DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, OGGETTI_ARRAY(index_obj), v_index, offset, variable_short_name, xmlchild10.InnerText, Calibration_0based_Array)
                                                                                                        End Select
                                                                                                    Next
                                                                                            End Select
                                                                                        Next
                                                                                End Select
                                                                            Next
                                                                        End If


                                                                    ' Axis points start from offset 0, and v_index
                                                                    ' starts at -1 so the first axis block can be
                                                                    ' recognised.
                                                                    Case "SW-AXIS-CONTS"
                                                                        Dim offset = 0
                                                                        Dim v_index As Integer = -1
                                                                        If index_obj > 0 Then
                                                                            ' For objects with Equispaziato set, axis points in
                                                                            ' the file are ignored entirely.
                                                                            If Not OGGETTI_ARRAY(index_obj).Equispaziato Then

                                                                                For Each xmlchild8 As System.Xml.XmlNode In xmlchild6.ChildNodes
                                                                                    Select Case xmlchild8.Name
                                                                                        Case "SW-AXIS-CONT"
                                                                                            Dim oggetto = OGGETTI_ARRAY(index_obj)
                                                                                            ' The first SW-AXIS-CONT is written with index 3 and
                                                                                            ' every later one with index 4. For a map with X and
                                                                                            ' Y axes that gives 3 and 4, and a third axis would
                                                                                            ' also use 4.
                                                                                            If v_index = -1 Then
                                                                                                v_index = 3
                                                                                            Else
                                                                                                v_index = 4
                                                                                            End If


                                                                                            For Each xmlchild9 As System.Xml.XmlNode In xmlchild8.ChildNodes
                                                                                                Select Case xmlchild9.Name
                                                                                                    Case "CATEGORY"
                                                                                                        Dim assecategory As String = xmlchild9.InnerText
                                                                                                    ' Axis CATEGORY is read but not used. Only the
                                                                                                    ' numeric V entries under SW-VALUES-PHYS are
                                                                                                    ' written.
                                                                                                    Case "SW-VALUES-PHYS" 'Valore della Variabile
                                                                                                        For Each xmlchild10 As System.Xml.XmlNode In xmlchild9.ChildNodes
                                                                                                            Select Case xmlchild10.Name
                                                                                                                Case "V"
                                                                                                                    DaNomeVariabileEValoreNumericaAssegnaByteInBufferBinarioDellaTabella(finestra, oggetto, v_index, offset, variable_short_name, xmlchild10.InnerText, Calibration_0based_Array)
                                                                                                            End Select
                                                                                                        Next
                                                                                                End Select
                                                                                            Next
                                                                                    End Select
                                                                                Next
                                                                            End If
                                                                        End If

                                                                    Case "SW-CS-HISTORY"
                                                                        If index_obj > 0 Then
                                                                            ' The histories grow on demand, with 1000 spare
                                                                            ' slots, and each new slot gets an empty history.
                                                                            ' For example, a length of 1000 with index_obj 1200
                                                                            ' grows to indices 0 to 2200, then slot 1200 is
                                                                            ' replaced.
                                                                            If historys.Length < index_obj + 1 Then
                                                                                Dim nelem As Integer = historys.Length
                                                                                ReDim Preserve historys(0 To index_obj + 1000)
                                                                                For i As Integer = nelem To historys.Length - 1
                                                                                    historys(i) = New CalibrationHistoryClass
                                                                                Next
                                                                            End If
                                                                            ' The history is built from the SW-CS-HISTORY node
                                                                            ' and stored at the object's index, so histories
                                                                            ' line up with OGGETTI_ARRAY entries.
                                                                            historys(index_obj) = New CalibrationHistoryClass(xmlchild6)
                                                                        End If

                                                                End Select
                                                            Next


                                                            ' end of implementation for

                                                    End Select
                                                Next


                                        End Select
                                    Next

                            End Select
                        Next
                End Select
            Next
        Next

        ' After parsing, the histories are padded with empty entries or cut back to exactly
        ' OGGETTI_ARRAY.Length. For example, with 1000 histories and 1500 objects, slots 1000 to
        ' 1499 are added, while with 2201 histories and 1500 objects the extra entries are
        ' dropped.
        If historys.Length < OGGETTI_ARRAY.Length Then
            Dim nelem As Integer = historys.Length
            ReDim Preserve historys(0 To OGGETTI_ARRAY.Length - 1)
            For i As Integer = nelem To historys.Length - 1
                historys(i) = New CalibrationHistoryClass
            Next
        ElseIf historys.Length > OGGETTI_ARRAY.Length Then
            ReDim Preserve historys(0 To OGGETTI_ARRAY.Length - 1)
        End If


        ' Warns only when some names in the file went unmatched and at least one key field,
        ' possibly the chosen one, has a higher count. For example, 10 variables with 7 matched by
        ' FactoryName but 10 by ASAPName triggers it, while 7 unmatched under every key returns
        ' True.
        If variablecount < variablecount_InCDFXFile AndAlso _
            (variablecount < variablecount_FactoryName Or _
            variablecount < variablecount_DisplayName Or _
            variablecount < variablecount_ASAPName) Then
            ' Almeno uno dei nomi delle variabili non compreso nel file eventualmente caricato
            Dim nomelib As String = ""
            ' The localised name of the current key field is placed into message 270.
            Select Case CDFXKeyFiled
                Case KeyFieldEnum.FactoryName
                    nomelib = GallaNor.EvneZa.GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "FactoryName")
                Case KeyFieldEnum.DisplayName
                    nomelib = GallaNor.EvneZa.GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "DisplayName")
                Case KeyFieldEnum.ASAPName
                    nomelib = GallaNor.EvneZa.GetMenuItem(_dictionaryDataSet, "Dictionary", _languageCode, "ASAPName")
            End Select
            Dim myStrings() As String = New String() {nomelib}
            ' Passes False rather than silent_mode, so silent_mode does not filter this question.
            If Filtered_Gestione_MsgBox(False, parentform, _languageDataSet, _dictionaryDataSet, _languageCode, MsgBoxStyle.YesNo, 270, myStrings) = vbYes Then
                ' The user chooses a new key field, shown the match count of each key against the
                ' total in the file. Undefined means the choice was cancelled.
                Dim nuovaChiave As KeyFieldEnum = SelectKeyField(parentform _
                                                              , variablecount_InCDFXFile _
                                                              , variablecount_FactoryName _
                                                              , variablecount_DisplayName _
                                                              , variablecount_ASAPName)
                If nuovaChiave = KeyFieldEnum.Undefined Then
                    Return False
                End If
                CDFXKeyFiled = nuovaChiave

                ' The whole read restarts with the new key. descriptorName is now set, so no
                ' descriptor prompt appears, but the descriptor is loaded again and, with reset,
                ' the buffer is cleared before being refilled.
                GoTo Rileggi

            End If

            ' Reached when the user declines to change the key field. Values matched under the
            ' current key have already been written to the buffer.
            Return False

        End If


        '/CDFX CALIBRATION DESCRIPTION

        Return True

    End Function

End Class
End Namespace
