Imports LandaVik

Namespace Calibration.Conversion
Partial Module ComparisonModule

    ''' <summary>
    ''' Returns True when the tag, or any tag under it in the group tree, appears in nodeTags. An
    ''' empty nodeTags always gives False, even for the root.
    ''' </summary>
    Public Function HasMatchingPath(ByVal nodeTags As String(), ByVal groupIndex As Integer, ByVal tagId As String, ByVal childIndex As Integer) As Boolean
        'ritorna vero se il gruppo è stato trovato, anche in un TAG della catena dei padri
        If nodeTags.Length > 0 Then

            ' Index 0 is treated as the root, which matches any non-empty list.
            If childIndex = 0 Then
                'è il root node
                Return True
            End If

            'controllo che il mio tag sia presente nell'array dei NodeTag (o come tag intero o con l'estensione del padre (indpadre.indtag))

            Dim lastIndex As Integer
            Dim tagPosition As Integer

            lastIndex = UBound(nodeTags)
            'cerco se è già presente un nodetag uguale al mio
            For tagPosition = 0 To lastIndex Step 1
                If nodeTags(tagPosition) Is Nothing Then
                Else
                    ' A dotted entry matches only on its whole first segment: tagId "12" matches
                    ' "12" and "12.4" but not "123". Null entries are skipped first because Or
                    ' evaluates both sides.
                    If nodeTags(tagPosition) = tagId Or nodeTags(tagPosition).StartsWith(tagId & ".") Then Return True
                End If
            Next
            '------------------------------------------------------------------------------
            If App.State.ApplicationState.Calibrations(groupIndex).GRUPPI_ARRAY(childIndex).ChildrenIndexes Is Nothing Then
            Else
                'continuo a cercare sui miei figli se il gruppo non è stato ancora trovato
                For Each subIndex As Integer In App.State.ApplicationState.Calibrations(groupIndex).GRUPPI_ARRAY(childIndex).ChildrenIndexes
                    ' Walks ChildrenIndexes depth first and stops at the first descendant that
                    ' matches; groupIndex stays the same calibration throughout.
                    If HasMatchingPath(nodeTags, groupIndex, App.State.ApplicationState.Calibrations(groupIndex).GRUPPI_ARRAY(subIndex).ID_Db, subIndex) = True Then
                        Return True
                    End If
                Next
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' Paints every value-group node in the subtree with the plain values colour, with no
    ''' comparison. Reference value groups count only while NodesVisible is True. Recursion goes
    ''' only through qualifying nodes, so anything under another kind of node is left untouched.
    ''' </summary>
    Public Sub ApplyValueGroupColors( _
    ByVal groupIndex As Integer, _
    ByVal parentNode As DevComponents.AdvTree.Node, _
    ByVal updateStyle As Boolean _
    )

        Dim childNode As DevComponents.AdvTree.Node
        Dim valueGroupIndex As Integer
        For Each childNode In parentNode.Nodes
            Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = childNode.DataKey
            If tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValori _
                    Or (tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValoriReference _
                        And CalibrationGrid2.CalibrationGridModule.NodesVisible = True) Then
                'gruppo under solo quelli caricati con dati reali
                valueGroupIndex = tag.GroupIndex
                ' The on-screen style changes only when updateStyle is set, but the colour in the
                ' tag is always updated, so the tag holds the intended colour even when the tree
                ' is not repainted.
                If updateStyle Then
                    If childNode.Style.BackColor <> LorneNex.COLORE_GRUPPI_VALORI Then
                        childNode.Style.BackColor = LorneNex.COLORE_GRUPPI_VALORI
                    End If
                End If
                If tag.NodeColor <> LorneNex.COLORE_GRUPPI_VALORI Then
                    tag.NodeColor = LorneNex.COLORE_GRUPPI_VALORI
                    ' The changed tag is written back to DataKey so the node keeps the new colour.
                    childNode.DataKey = tag
                End If
                'chiamo la funzione sui miei figli
                ApplyValueGroupColors(groupIndex, childNode, updateStyle)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Colours each value group by comparing it with the opposite calibration. Unlike
    ''' ApplyValueGroupColors, recursion goes into every child node whatever its kind.
    ''' </summary>
    Public Sub ApplyGroupColorsRecursive( _
       ByVal groupIndex As Integer, _
       ByVal parentNode As DevComponents.AdvTree.Node, _
       ByVal updateStyle As Boolean _
       )
        Dim childNode As DevComponents.AdvTree.Node
        Dim valueGroupIndex As Integer
        For Each childNode In parentNode.Nodes
            'alcuni nodi sono stati 
            'aggiunti con il testo osservato (per prelevare i dati degli errori di comunicazione)
            'e quindi non hanno datakey
            Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = childNode.DataKey
            If tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValori _
                    Or (tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValoriReference _
                        And CalibrationGrid2.CalibrationGridModule.NodesVisible = True) Then
                'lo sfondo viene cambiato solo se il padre non è rimpiazzato

                valueGroupIndex = tag.GroupIndex
                'aggiorno lo sfondo
                If ApplyNodeColor(groupIndex, App.State.ApplicationState.Calibrations(groupIndex).GRUPPI_ARRAY(valueGroupIndex).NodeTag, childNode, updateStyle) = False Then
                    'se gruppo non contraddistinto aggiorno il colore dei figli
                    Dim stillUnchanged As Boolean
                    stillUnchanged = True
                    ' A fresh True flag for each group, so a group that compares equal still takes
                    ' the difference colour if a value group below it already carries a non-values
                    ' colour.
                    PropagateColorFlag(groupIndex, childNode, stillUnchanged, updateStyle)
                End If
            End If
            'chiamo la funzione sui miei figli
            ApplyGroupColorsRecursive(groupIndex, childNode, updateStyle)
        Next
    End Sub

    ''' <summary>
    ''' The argument is a calibration index, in practice the compared window. A negative index
    ''' returns Nothing, which for a Color structure is Color.Empty. Otherwise the colour tells
    ''' whether the compared calibration is a reference.
    ''' </summary>
    Public Function GetGroupColor(ByVal groupIndex As Integer) As System.Drawing.Color
        If groupIndex < 0 Then
            Return Nothing
        End If

        If App.State.ApplicationState.Calibrations(groupIndex).ReferenceCalibrationType = True Then
            Return LorneNex.COLORE_GRUPPI_DIVERSI_DA_REFERENCE
        Else
            Return LorneNex.COLORE_GRUPPI_DIVERSI
        End If

    End Function

    ''' <summary>
    ''' Returns True when CompareGroups reports the group different, after painting it with the
    ''' difference colour. Returns False after painting it with the values colour. The colour comes
    ''' from the compared window's calibration, so differences against a reference look distinct.
    ''' </summary>
    Public Function ApplyNodeColor( _
       ByVal groupIndex As Integer, _
       ByVal nodeTagIndex As Integer, _
       ByVal node As DevComponents.AdvTree.Node, _
       ByVal updateStyle As Boolean _
       ) As Boolean
        Dim compareWindow As Integer = App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto
        If Not CompareGroups(groupIndex, nodeTagIndex) Then
            'il nodo del gruppo di cui è stato trovato il NodeTag non è contraddistinto
            If updateStyle Then
                If node.Style.BackColor <> GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto) Then
                    node.Style.BackColor = GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto)
                End If
            End If
            'aggiorno il datakey
            Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = node.DataKey
            If tag.NodeColor <> GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto) Then
                tag.NodeColor = GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto)
                node.DataKey = tag
            End If
            Return True
        Else
            If updateStyle Then
                If node.Style.BackColor <> LorneNex.COLORE_GRUPPI_VALORI Then
                    node.Style.BackColor = LorneNex.COLORE_GRUPPI_VALORI
                End If
            End If
            'aggiorno il datakey
            Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = node.DataKey
            If tag.NodeColor <> LorneNex.COLORE_GRUPPI_VALORI Then
                tag.NodeColor = LorneNex.COLORE_GRUPPI_VALORI
                node.DataKey = tag
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Depth first over the value-group nodes under parentNode. stillUnchanged is ByRef: once a
    ''' node with a non-values colour is met, it stays False for the rest of the walk, including the
    ''' remaining siblings and the callers above. Every value-group node visited from then on takes
    ''' the difference colour.
    ''' </summary>
    Public Sub PropagateColorFlag(ByVal groupIndex As Integer, ByVal parentNode As DevComponents.AdvTree.Node, ByRef stillUnchanged As Boolean, ByVal updateStyle As Boolean)
        Dim valueGroupIndex As Integer
        'esamino i miei figli
        Dim childNode As DevComponents.AdvTree.Node
        For Each childNode In parentNode.Nodes

            Dim tag As CalibrationTreeView.CalibrationTreeBuilder.NodeTag = childNode.DataKey
            If tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValori _
                    Or (tag.Kind = CalibrationTreeView.CalibrationTreeBuilder.NodeKind.GruppoValoriReference _
                        And CalibrationGrid2.CalibrationGridModule.NodesVisible = True) Then
                valueGroupIndex = tag.GroupIndex
                '------------------------------------------------------------------------
                If tag.NodeColor <> LorneNex.COLORE_GRUPPI_VALORI Then
                    stillUnchanged = False
                End If

                'continuo a cercarlo se non l' ho ancora trovato
                If stillUnchanged = True Then
                    'ricorsiva
                    PropagateColorFlag(groupIndex, childNode, stillUnchanged, updateStyle)
                End If
                ' Checked after the recursive call, so a node whose descendant differs is painted
                ' too.
                If stillUnchanged = False Then
                    If updateStyle Then
                        If childNode.Style.BackColor <> GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto) Then
                            childNode.Style.BackColor = GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto)
                        End If
                    End If
                    If tag.NodeColor <> GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto) Then
                        tag.NodeColor = GetGroupColor(App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto)
                        childNode.DataKey = tag
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps an object index in groupIndex to the index of the same object in the compared
    ''' calibration, or -1 when there is no compared window or no match.
    ''' </summary>
    Public Function ResolveObjectIndex(ByVal groupIndex As Integer, ByVal objectIndex As Integer) As Integer
        Dim oppositeWindow As Integer = App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto
        If oppositeWindow <= -1 Then
            '-1 vuol dire che il gruppo non è contraddistinto in modo ambiguo
            Return -1
        Else
            ' Class 2 matches by name rather than position: modes 3 and 4 by trimmed FactoryName,
            ' 5 and 6 by display identifier. Any other mode returns -1.
            If App.State.ApplicationState.Calibrations(groupIndex).CompareMode_Class = 2 Then
                'non va fatta riferendosi alla write o alla read ma alla write o alla read dello stesso
                'oggetto nel gruppo nel quale il gruppo è contraddistinto
                'ricerco l' uguale nella finestra opposta
                'dovrebbe avvenire tramite una ricerca non per indici ma per nomi
                'in quanto il gruppo è di modello 2
                Select Case App.State.ApplicationState.Calibrations(groupIndex).memberCompareMode
                    Case 3, 4
                        Dim key As String = Trim(DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).FactoryName)
                        Dim foundIndex As Integer
                        ' A blank name is not looked up and ends in -1.
                        If key.Length > 0 Then
                            If App.State.ApplicationState.Calibrations(oppositeWindow).FactoryNameDictionary.TryGetValue(key, _
                                                                                                       foundIndex) = True Then
                                Return foundIndex
                            End If
                        End If
                    Case 5, 6
                        ' The display identifier is read at LanguageIndex + 1.
                        Dim key As String = Trim(DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).DisplayIdentifierOggetto(App.State.ApplicationState.LanguageIndex + 1))
                        Dim foundIndex As Integer
                        If key.Length > 0 Then
                            If App.State.ApplicationState.Calibrations(oppositeWindow).DisplayIdentifierDictionary.TryGetValue(key, _
                                                                                                              foundIndex) = True Then
                                Return foundIndex
                            End If
                        End If
                End Select

                Return -1
            Else
                'modello di gruppo 1=definito, non dovrebbe essere passato alla routine qui introdotta per problemi
                'di perdita di prestazione
                'ricerco l' uguale nella finestra opposta in base all' indice del gruppo
                If App.State.ApplicationState.Calibrations(oppositeWindow).num_oggetti >= objectIndex Then
                    ' Objects are used from 1 to num_oggetti, so with 40 objects index 40 is kept
                    ' and 41 gives -1.
                    Return objectIndex
                Else
                    Return -1
                End If
            End If


        End If
    End Function

    ''' <summary>
    ''' Looks in the compared calibration for the first object with the same tipo, start byte and
    ''' start bit, then checks that the stored bytes agree. matchIndex keeps the found position even
    ''' when the bytes then differ, so a False return does not mean matchIndex is -1.
    ''' </summary>
    Public Function FindMatchingField(ByVal groupIndex As Integer, ByVal objectIndex As Integer, ByRef matchIndex As Integer) As Boolean
        'VEDI ANCHE STRINGACONFRONTO NONCOMPATIBILEDALTIPOBYTE()
        'confronta i byte iniziali e il tipo nei gruppi indicizzati, nella finestra opposta a quella in cui è contenuto l' gruppo indicizz0n
        'il risultato è true se trova un gruppo con lo stesso tipo di dato e lo stesso byte iniziale, 
        'false se non li trova o se il gruppo è contraddistinto in modo ambiguo
        'false se il byte è fuori range
        'se ritorna true il gruppo della finestra opposta è prelevato in indice
        '
        'la routine è usata nella scrittura

        'nel caso del tipo dato =9 , invece viene controllato orrendamente
        'se i byte letti nel primo gruppo, sono in un secondo gruppo.
        'se i byte letti nei due gruppi sono identici (a livello di byte)--> true
        'se i byte letti nei due gruppi sono differenti (per un solo byte)--> false

        Dim contbyte As Integer, FinestraOpposta As Integer
        Dim byte2 As Byte
        Dim byte1 As Byte
        Dim letto_con_successo As Boolean = True
        Dim trovatoUgualeConByteInizio_Tipo As Boolean
        Dim DueBytes(3) As Byte
        Dim contenutobyte As Integer
        ' Reset first so no value from the caller survives a failed search.
        matchIndex = -1
        trovatoUgualeConByteInizio_Tipo = True
        FinestraOpposta = App.State.ApplicationState.Calibrations(groupIndex).finestra_confronto
        If FinestraOpposta <= -1 Then  'vuol dire che il gruppo non è contraddistinto in modo ambiguo
            letto_con_successo = False
        Else
            ' The first match in index order wins; later objects with the same type and start are
            ' never looked at.
            For contbyte = 1 To App.State.ApplicationState.Calibrations(FinestraOpposta).num_oggetti
                If DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).tipo = DirectCast(App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(contbyte), GallaNor.OggettoDescrittoreClass).tipo _
                              And DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte = DirectCast(App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(contbyte), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte _
                              And DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QBit = DirectCast(App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(contbyte), GallaNor.OggettoDescrittoreClass).byte_inizio.QBit Then
                    matchIndex = contbyte
                    Exit For
                End If
            Next

            'se l' elemento non è ancora stato trovato 
            If matchIndex = -1 Then
                letto_con_successo = False
            Else

                ' Type 9 compares only the first byte read into DueBytes, taken from each
                ' calibration at its own start byte.
                If DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).tipo = 9 Then
                    '2 bytes
                    If (CalibrationGrid2.CalibrationGridModule.ReadRawBytes(groupIndex, App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), DueBytes, DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte) = False) Then
                        byte1 = 0
                        byte2 = 0
                        ' Once a read fails the flag stays False, so the equality test below fails
                        ' even if the other read succeeds.
                        trovatoUgualeConByteInizio_Tipo = False
                    Else
                        byte1 = DueBytes(0)
                    End If
                    If (CalibrationGrid2.CalibrationGridModule.ReadRawBytes(FinestraOpposta, App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(matchIndex), DueBytes, DirectCast(App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(matchIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte) = False) Then
                        byte1 = 0
                        byte2 = 0
                        trovatoUgualeConByteInizio_Tipo = False
                    Else
                        byte2 = DueBytes(0)
                    End If
                    If (byte1 = byte2 And trovatoUgualeConByteInizio_Tipo = True) Then
                        'qua arriva solo se tutto il byte è stato letto con successo copre anche il caso in cui il gruppo è sub range
                    Else
                        letto_con_successo = False
                    End If
                Else
                    'tutto quello che segue serve in caso il gruppo sia sub range
                    contenutobyte = DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).lunghezza_in_bytes.QByte - 1
                    ' A length of zero gives an empty loop and the result stays True, so type and
                    ' start alone decide the match.
                    For contbyte = 0 To contenutobyte
                        If (CalibrationGrid2.CalibrationGridModule.TryReadCalibrationByte(groupIndex, DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + contbyte, byte1) = False) Then
                            byte1 = 0
                            byte2 = 0
                            trovatoUgualeConByteInizio_Tipo = False
                        End If

                        If (CalibrationGrid2.CalibrationGridModule.TryReadCalibrationByte(FinestraOpposta, DirectCast(App.State.ApplicationState.Calibrations(FinestraOpposta).OGGETTI_ARRAY(matchIndex), GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + contbyte, byte2) = False) Then
                            byte2 = 0
                            byte1 = 0
                            trovatoUgualeConByteInizio_Tipo = False
                        End If
                        If trovatoUgualeConByteInizio_Tipo Then 'scatta se ho preso tutto il byte del gruppo sub range
                            ' GiaLetto is set when every read up to the last byte succeeded,
                            ' before that last pair is compared, so it marks a complete read
                            ' rather than equal bytes.
                            If contbyte = contenutobyte Then 'se sono sul'ultimo byte del testo
                                DirectCast(App.State.ApplicationState.Calibrations(groupIndex).OGGETTI_ARRAY(objectIndex), GallaNor.OggettoDescrittoreClass).GiaLetto = True
                            End If
                        End If
                        If (byte1 = byte2 And trovatoUgualeConByteInizio_Tipo = True) Then
                            'qua arriva solo se tutto il byte è stato letto con successo copre anche il caso in cui il gruppo è sub range
                        Else
                            letto_con_successo = False
                            ' Stops at the first differing or unreadable byte.
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return letto_con_successo

    End Function

End Module
End Namespace
