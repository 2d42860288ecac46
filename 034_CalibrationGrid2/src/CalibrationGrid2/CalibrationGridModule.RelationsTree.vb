' Builds the relations tree shown in a calibration editor for one object, and colours each axis
' entry by comparing it with the matching object on that calibration's comparison page.
' PopulateRelationsTree first clears the editor's root node and labels it with the object's name
' and description. It then adds up to three branches under the root: the object's variable and
' axis scalings, the arrays that use this object as a shared axis, and the groups the object
' belongs to. All data is read from ApplicationState.Calibrations and written into
' ApplicationState.CalibrationEditors at the same index pagg. The tree control is redrawn once, at
' the end.
Imports GallaNor
Imports ECTDbClassLibrary
Imports DevComponents.Tree
Imports App.State
Imports App.Menus
Imports Calibration.Conversion

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
    ''' <summary>
    ''' Rebuilds the whole tree for object ogg of calibration pagg, with no incremental update. Each
    ''' axis text comes from the Scaling.Show call of a RigaClassFromDatabase row, and a leaf is
    ''' drawn in the coral style only when a comparable object exists and its text for the same axis
    ''' differs.
    ''' </summary>
    Public Sub PopulateRelationsTree(ByVal pagg As Integer, ByVal ogg As Integer)
        'Riempie l'albero relazioni dell' oggetto descrittore di default la voce relations
        Dim index_pg As Integer = ApplicationState.Calibrations(pagg).finestra_confronto
        Dim ogg_comp As Integer
        ' ogg_comp receives the index of the equivalent object on the comparison page; every later
        ' test treats -1 as "no counterpart", and every colouring decision depends on it.
        Dim res As Boolean = ComparisonModule.CompareObject(pagg, False, ogg, ogg_comp) 'cerca nella pagina di confronto l'oggetto equivalente
        'resetta l'albero
        ApplicationState.CalibrationEditors(pagg).RootNode.Nodes.Clear()
        ' The text tables are read at LanguageIndex + 1, so a LanguageIndex of 0 reads entry 1;
        ' the same offset is used for every display name, description and group name below.
        ApplicationState.CalibrationEditors(pagg).RootNode.Cells(0).Text = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        'imposta testo descrizione albero
        Dim strdescr As New DevComponents.DotNetBar.SuperTooltipInfo
        strdescr.Color = DevComponents.DotNetBar.eTooltipColor.Yellow
        strdescr.BodyText = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
        ' The description tooltip is attached to the root node itself, so it follows the root even
        ' though its children are replaced on every call.
        ApplicationState.CalibrationEditors(pagg).GetSuperTooltip().SetSuperTooltip(ApplicationState.CalibrationEditors(pagg).RootNode, strdescr)

        'Riempie l'albero relazioni dell' oggetto descrittore di default la voce relations
        Dim cell As Cell

        ' This is the base style, white on white, so the 90 degree gradient shows as a flat fill;
        ' it is used only for the root node.
        Dim es As DevComponents.Tree.ElementStyle
        es = New DevComponents.Tree.ElementStyle()
        es.BackColor = System.Drawing.Color.White
        es.BackColor2 = System.Drawing.Color.White
        es.BackColorGradientAngle = 90
        es.BorderBottom = eStyleBorderType.Solid
        es.BorderBottomWidth = 1
        es.BorderColor = System.Drawing.Color.DarkGray
        es.BorderLeft = eStyleBorderType.Solid
        es.BorderLeftWidth = 1
        es.BorderRight = eStyleBorderType.Solid
        es.BorderRightWidth = 1
        es.BorderTop = eStyleBorderType.Solid
        es.BorderTopWidth = 1
        es.CornerDiameter = 4
        es.CornerType = eCornerType.Rounded
        es.Description = "BAse"
        es.Name = "StilettoBase"
        es.PaddingBottom = 3
        es.PaddingLeft = 3
        es.PaddingRight = 3
        es.PaddingTop = 3
        es.TextColor = System.Drawing.Color.Black

        Dim customfamily As String = "Arial"
        ' Only when Presente_font accepts the family is es.Font replaced, with a size taken from
        ' GetCustomFontSize for the current FontSizeLevel. The styles below copy es.Font, so they
        ' all follow this size.
        If Presente_font(customfamily) Then
            Dim chiave As New System.Drawing.Font(customfamily, 10)
            Dim customized_font As New System.Drawing.Font(customfamily, GetCustomFontSize(ApplicationState.FontSizeLevel))
            es.Font = customized_font
        End If

        ' This is the header style (light goldenrod to goldenrod) used for the section and label
        ' nodes. It gets its own Font instance built from the family and size of es, so the styles
        ' share no Font object.
        Dim esvar As DevComponents.Tree.ElementStyle
        esvar = New DevComponents.Tree.ElementStyle()
        esvar.BackColor = System.Drawing.Color.LightGoldenrodYellow
        esvar.BackColor2 = System.Drawing.Color.Goldenrod
        esvar.BackColorGradientAngle = 90
        esvar.BorderBottom = eStyleBorderType.Solid
        esvar.BorderBottomWidth = 1
        esvar.BorderColor = System.Drawing.Color.DarkGray
        esvar.BorderLeft = eStyleBorderType.Solid
        esvar.BorderLeftWidth = 1
        esvar.BorderRight = eStyleBorderType.Solid
        esvar.BorderRightWidth = 1
        esvar.BorderTop = eStyleBorderType.Solid
        esvar.BorderTopWidth = 1
        esvar.CornerDiameter = 4
        esvar.CornerType = eCornerType.Rounded
        esvar.Description = "Orange"
        esvar.Name = "StilettoVar"
        esvar.PaddingBottom = 3
        esvar.PaddingLeft = 3
        esvar.PaddingRight = 3
        esvar.PaddingTop = 3
        esvar.TextColor = System.Drawing.Color.Black
        esvar.Font = New System.Drawing.Font(es.Font.FontFamily, es.Font.Size)

        ' This green style is used only for the shared-axis arrays section (tipo 60 and 61) and
        ' its entries.
        Dim essh As DevComponents.Tree.ElementStyle
        essh = New DevComponents.Tree.ElementStyle()
        essh.BackColor = System.Drawing.Color.LightGreen
        essh.BackColor2 = System.Drawing.Color.Green
        essh.BackColorGradientAngle = 90
        essh.BorderBottom = eStyleBorderType.Solid
        essh.BorderBottomWidth = 1
        essh.BorderColor = System.Drawing.Color.DarkGray
        essh.BorderLeft = eStyleBorderType.Solid
        essh.BorderLeftWidth = 1
        essh.BorderRight = eStyleBorderType.Solid
        essh.BorderRightWidth = 1
        essh.BorderTop = eStyleBorderType.Solid
        essh.BorderTopWidth = 1
        essh.CornerDiameter = 4
        essh.CornerType = eCornerType.Rounded
        essh.Description = "Green"
        essh.Name = "StilettoSH"
        essh.PaddingBottom = 3
        essh.PaddingLeft = 3
        essh.PaddingRight = 3
        essh.PaddingTop = 3
        essh.TextColor = System.Drawing.Color.Black
        essh.Font = New System.Drawing.Font(es.Font.FontFamily, es.Font.Size)


        ' This yellow style is used for the groups section and each group entry.
        Dim esg As DevComponents.Tree.ElementStyle
        esg = New DevComponents.Tree.ElementStyle()
        esg.BackColor = System.Drawing.Color.LightYellow
        esg.BackColor2 = System.Drawing.Color.Yellow
        esg.BackColorGradientAngle = 90
        esg.BorderBottom = eStyleBorderType.Solid
        esg.BorderBottomWidth = 1
        esg.BorderColor = System.Drawing.Color.DarkGray
        esg.BorderLeft = eStyleBorderType.Solid
        esg.BorderLeftWidth = 1
        esg.BorderRight = eStyleBorderType.Solid
        esg.BorderRightWidth = 1
        esg.BorderTop = eStyleBorderType.Solid
        esg.BorderTopWidth = 1
        esg.CornerDiameter = 4
        esg.CornerType = eCornerType.Rounded
        esg.Description = "Green"
        esg.Name = "StilettoG"
        esg.PaddingBottom = 3
        esg.PaddingLeft = 3
        esg.PaddingRight = 3
        esg.PaddingTop = 3
        esg.TextColor = System.Drawing.Color.Black
        esg.Font = New System.Drawing.Font(es.Font.FontFamily, es.Font.Size)

        ' This cyan style marks an axis leaf that either has nothing to compare against or matches
        ' its counterpart's text exactly.
        Dim esw As New DevComponents.Tree.ElementStyle()
        esw.BackColor = System.Drawing.Color.LightCyan
        esw.BackColor2 = System.Drawing.Color.Cyan
        esw.BackColorGradientAngle = 90
        esw.BorderBottom = eStyleBorderType.Solid
        esw.BorderBottomWidth = 1
        esw.BorderColor = System.Drawing.Color.DarkGray
        esw.BorderLeft = eStyleBorderType.Solid
        esw.BorderLeftWidth = 1
        esw.BorderRight = eStyleBorderType.Solid
        esw.BorderRightWidth = 1
        esw.BorderTop = eStyleBorderType.Solid
        esw.BorderTopWidth = 1
        esw.CornerDiameter = 4
        esw.CornerType = eCornerType.Rounded
        esw.Description = "Green"
        esw.Name = "StilettoS"
        esw.PaddingBottom = 3
        esw.PaddingLeft = 3
        esw.PaddingRight = 3
        esw.PaddingTop = 3
        esw.TextColor = System.Drawing.Color.Black
        esw.Font = New System.Drawing.Font(es.Font.FontFamily, es.Font.Size)

        ' This coral style marks an axis leaf whose scaled text differs from the counterpart's
        ' text for the same axis.
        Dim esr As New DevComponents.Tree.ElementStyle()
        esr.BackColor = System.Drawing.Color.LightCoral
        esr.BackColor2 = System.Drawing.Color.Coral
        esr.BackColorGradientAngle = 90
        esr.BorderBottom = eStyleBorderType.Solid
        esr.BorderBottomWidth = 1
        esr.BorderColor = System.Drawing.Color.DarkGray
        esr.BorderLeft = eStyleBorderType.Solid
        esr.BorderLeftWidth = 1
        esr.BorderRight = eStyleBorderType.Solid
        esr.BorderRightWidth = 1
        esr.BorderTop = eStyleBorderType.Solid
        esr.BorderTopWidth = 1
        esr.CornerDiameter = 4
        esr.CornerType = eCornerType.Rounded
        esr.Description = "Green"
        esr.Name = "StilettoS"
        esr.PaddingBottom = 3
        esr.PaddingLeft = 3
        esr.PaddingRight = 3
        esr.PaddingTop = 3
        esr.TextColor = System.Drawing.Color.Black
        esr.Font = New System.Drawing.Font(es.Font.FontFamily, es.Font.Size)

        ' ApplyBorderStyle runs after every esr property has been set, so any change it makes is
        ' not overwritten by the assignments above.
        ApplyBorderStyle(esr)

        ' The root takes the base style here, after es is complete, including the font chosen
        ' above.
        ApplicationState.CalibrationEditors(pagg).RootNode.Style = es  'stile base

        Dim bar_txt As String
        Dim scaled_txt As String
        ' FloatValue takes precedence over Signed. A float object uses RELATIONS_FLOAT whatever
        ' its Signed flag, and only non-float objects choose between the signed and unsigned
        ' texts. The chosen text is passed to every Scaling.Show call for this object.
        If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).FloatValue = True Then
            bar_txt = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_FLOAT", Nothing)
        Else
            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Signed Then
                bar_txt = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_SIGNED", Nothing)
            Else
                bar_txt = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
            End If
        End If

        ' The counterpart's text is chosen with the same rule, from the counterpart's own flags.
        ' It is only read in branches where ogg_comp is not -1.
        Dim bar_txt_c As String = ""
        If ogg_comp > -1 Then ' se c'è un oggetto paragonabile nella pagina di confronto
            If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).FloatValue = True Then
                bar_txt_c = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_FLOAT", Nothing)
            Else
                If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Signed Then
                    bar_txt_c = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_SIGNED", Nothing)
                Else
                    bar_txt_c = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
                End If
            End If
        End If
        'nodo principale
        Dim nodesha As New Node
        ' This is the content header under which the variable and axis nodes hang. It is attached
        ' to the root only in the point-array branch or the tipo 1 branch, so for any other object
        ' it is built but never shown.
        nodesha.DragDropEnabled = False
        nodesha.Style = esvar
        cell = New Cell
        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_CONTENT", Nothing)
        nodesha.Expanded = True
        nodesha.Cells.Add(cell)
        'fine
        '********************************************************************************************************
        '          NODI PER 2/ARRAY DI PUNTI
        '********************************************************************************************************
        If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 1 Or _
           ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 2 Then
            'ho un array di punti
            ApplicationState.CalibrationEditors(pagg).RootNode.Nodes.Add(nodesha)
            ' Reached only for tipondim 1 or 2. A shared-axis object shows a single BP entry built
            ' from its riga(3); otherwise the variable from riga(2) comes first and axis entries
            ' follow.
            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).AsseCondiviso Then ' se è asse condiviso
                Dim laAsseCondiviso As RigaClassFromDatabase
                laAsseCondiviso = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).riga(3)
                ' Show formats the row's scaling using the numeric-type text chosen above and a
                ' comma as separator. The string it returns is both the leaf text and the value
                ' compared with the counterpart.
                scaled_txt = laAsseCondiviso.Scaling.Show(bar_txt, ",")
                ' Setting the local to Nothing only drops this reference; the row still belongs to
                ' OGGETTI_ARRAY.
                laAsseCondiviso = Nothing

                Dim nodeshaBp As New Node
                nodeshaBp.DragDropEnabled = False
                nodeshaBp.Style = esvar
                cell = New Cell
                cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP", Nothing)
                nodeshaBp.Expanded = True
                nodeshaBp.Cells.Add(cell)
                nodesha.Nodes.Add(nodeshaBp)

                Dim nodeshaBpf As New Node
                nodeshaBpf.DragDropEnabled = False
                ' The colouring rule is the same in every branch. With no counterpart, or a
                ' counterpart of a different tipondim, the leaf stays cyan. Otherwise the two Show
                ' results are compared: "a,b" against "a,b" gives cyan, and "a,b" against "a,c"
                ' gives coral.
                If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                    nodeshaBpf.Style = esw
                Else
                    ' Objects with a different number of dimensions are not compared at all, so a
                    ' 1-D object against a 2-D counterpart always stays cyan.
                    If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                        nodeshaBpf.Style = esw
                    Else
                        Dim laAsseCondiviso_c As RigaClassFromDatabase
                        laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).riga(3)
                        Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                        laAsseCondiviso_c = Nothing
                        ' StrComp returns 0 only for equal strings, so any formatting difference
                        ' in the Show output, even in the separator or type text, turns the leaf
                        ' coral.
                        If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                            nodeshaBpf.Style = esw
                        Else
                            nodeshaBpf.Style = esr
                        End If

                    End If

                End If
                ' The leaf always shows this object's own text; the counterpart's text only
                ' decides the colour.
                cell = New Cell
                cell.Text = scaled_txt
                nodeshaBpf.Expanded = True
                nodeshaBpf.Cells.Add(cell)
                nodeshaBp.Nodes.Add(nodeshaBpf)
            Else ' se è asse non condiviso
                Dim laAsseCondiviso As RigaClassFromDatabase
                ' The non-shared case shows the variable from riga(2) first. Axis entries come
                ' from riga(3) and riga(4), or from the referenced shared-axis objects, further
                ' down.
                laAsseCondiviso = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).riga(2)
                scaled_txt = laAsseCondiviso.Scaling.Show(bar_txt, ",")

                laAsseCondiviso = Nothing

                ' The variable header is filled with its leaf before being attached, and it is
                ' added to nodesha before any axis node, so it appears first.
                Dim nodeshaBpv As New Node
                nodeshaBpv.DragDropEnabled = False
                nodeshaBpv.Style = esvar
                cell = New Cell
                cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_VARIABLE", Nothing)
                nodeshaBpv.Expanded = True
                nodeshaBpv.Cells.Add(cell)

                Dim nodeshaBpf As New Node
                nodeshaBpf.DragDropEnabled = False
                If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                    nodeshaBpf.Style = esw
                Else
                    If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                        nodeshaBpf.Style = esw
                    Else
                        Dim laAsseCondiviso_c As RigaClassFromDatabase
                        laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).riga(2)
                        Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                        laAsseCondiviso_c = Nothing
                        If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                            nodeshaBpf.Style = esw
                        Else
                            nodeshaBpf.Style = esr
                        End If

                    End If

                End If
                cell = New Cell
                cell.Text = scaled_txt
                nodeshaBpf.Expanded = True
                nodeshaBpf.Cells.Add(cell)
                ' Child order in nodesha follows the order of Nodes.Add: variable, then BP or BP1,
                ' then BP2.
                nodeshaBpv.Nodes.Add(nodeshaBpf)
                nodesha.Nodes.Add(nodeshaBpv)
                ' This flag decides where the axis scalings come from. When it is set, they come
                ' from the objects referenced by Bp1SharedAxes_Index and Bp2SharedAxes_Index. When
                ' it is clear, they come from this object's own riga(3) and riga(4).
                If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).ArrayConAssiCondivisi Then
                    '                  ASSE PUNTO 1
                    If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg) Is Nothing Then
                        'do nothing
                    Else
                        ' An index outside 0 to OGGETTI_ARRAY.Length - 1 is skipped. scaled_txt
                        ' then keeps the riga(2) text computed above, and the BP leaf shows that
                        ' text.
                        If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp1SharedAxes_Index < 0 Or _
                                    ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp1SharedAxes_Index >= ApplicationState.Calibrations(pagg).OGGETTI_ARRAY.Length Then
                            'do nothing
                        Else
                            '   ADATTO ASSE PUNTO 1
                            Dim idx As Integer = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp1SharedAxes_Index
                            Dim laAsseBp1 As RigaClassFromDatabase
                            ' The axis text is taken from riga(3) of the referenced axis object,
                            ' not from this object's own rows.
                            laAsseBp1 = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(idx).riga(3)
                            scaled_txt = laAsseBp1.Scaling.Show(bar_txt, ",")
                            laAsseBp1 = Nothing
                        End If

                    End If


                    Dim nodeshaBpb As New Node
                    nodeshaBpb.DragDropEnabled = False
                    nodeshaBpb.Style = esvar
                    cell = New Cell
                    ' Inside this branch tipondim is 1 or 2. A 1-D object labels its only axis BP,
                    ' and a 2-D object labels it BP1 so that it pairs with the BP2 node below.
                    If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 1 Then
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If

                    nodeshaBpb.Expanded = True
                    nodeshaBpb.Cells.Add(cell)


                    Dim nodeshaBpbs As New Node
                    nodeshaBpbs.DragDropEnabled = False
                    ' The counterpart is resolved the same way, through its own
                    ' Bp1SharedAxes_Index on the comparison page, so two arrays match when their
                    ' referenced axis objects format identically.
                    If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                        nodeshaBpbs.Style = esw
                    Else
                        If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                            nodeshaBpbs.Style = esw
                        Else
                            If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp) Is Nothing Then
                                'do nothing
                            Else
                                ' The counterpart's index is checked against the length of the
                                ' comparison page's array, not against this page's array.
                                If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp1SharedAxes_Index < 0 Or _
                                    ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp1SharedAxes_Index >= ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY.Length Then
                                    'do nothing
                                Else
                                    '   ADATTO ASSE PUNTO 1
                                    Dim idx_c As Integer = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp1SharedAxes_Index
                                    Dim laAsseCondiviso_c As RigaClassFromDatabase
                                    laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(idx_c).riga(3)
                                    Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                                    laAsseCondiviso_c = Nothing
                                    ' scaled_txt here is this object's BP1 text from above, so the
                                    ' comparison is made axis against axis.
                                    If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                                        nodeshaBpbs.Style = esw
                                    Else
                                        nodeshaBpbs.Style = esr
                                    End If
                                End If
                            End If
                        End If
                    End If

                    cell = New Cell
                    cell.Text = scaled_txt
                    nodeshaBpbs.Expanded = True
                    nodeshaBpbs.Cells.Add(cell)
                    nodeshaBpb.Nodes.Add(nodeshaBpbs)
                    ' The BP1 header is attached after its leaf, so it appears directly after the
                    ' variable header.
                    nodesha.Nodes.Add(nodeshaBpb)

                    ' A second axis is added only for 2-D objects, and 1-D objects stop after BP.
                    If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 2 Then
                        '                  ASSE PUNTO 2
                        If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg) Is Nothing Then
                            'do nothing
                        Else
                            ' The same bounds rule applies to Bp2SharedAxes_Index. If it fails,
                            ' scaled_txt still holds the BP1 text, and the BP2 leaf shows that
                            ' text.
                            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp2SharedAxes_Index < 0 Or _
                                        ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp2SharedAxes_Index >= ApplicationState.Calibrations(pagg).OGGETTI_ARRAY.Length Then
                                'do nothing
                            Else
                                '   ADATTO ASSE PUNTO 2
                                Dim idx As Integer = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).Bp2SharedAxes_Index
                                Dim laAsseBp2 As RigaClassFromDatabase
                                laAsseBp2 = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(idx).riga(3)
                                ' The second axis is also read from riga(3), but of the object
                                ' referenced by Bp2SharedAxes_Index.
                                scaled_txt = laAsseBp2.Scaling.Show(bar_txt, ",")
                                laAsseBp2 = Nothing
                            End If

                        End If

                        ' The BP2 header takes the same header style and is added last under
                        ' nodesha.
                        Dim nodeshaView2 As New Node
                        nodeshaView2.DragDropEnabled = False
                        nodeshaView2.Style = esvar
                        cell = New Cell
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP2", Nothing)
                        nodeshaView2.Expanded = True
                        nodeshaView2.Cells.Add(cell)

                        Dim nodeshaView2f As New Node
                        nodeshaView2f.DragDropEnabled = False
                        If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                            nodeshaView2f.Style = esw
                        Else
                            If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                                nodeshaView2f.Style = esw
                            Else
                                '                 ADATTO ASSE PUNTO 2
                                If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp) Is Nothing Then
                                    'do nothing
                                Else

                                    ' The counterpart's second axis is resolved through its own
                                    ' Bp2SharedAxes_Index and bounds-checked against the
                                    ' comparison page.
                                    If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp2SharedAxes_Index < 0 Or _
                                        ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp2SharedAxes_Index >= ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY.Length Then
                                        'do nothing
                                    Else
                                        '   ADATTO ASSE PUNTO 2
                                        Dim idx_c As Integer = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).Bp2SharedAxes_Index
                                        Dim laAsseCondiviso_c As RigaClassFromDatabase
                                        laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(idx_c).riga(3)
                                        Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                                        laAsseCondiviso_c = Nothing
                                        ' As for BP1, equal Show output keeps the leaf cyan and
                                        ' any difference makes it coral.
                                        If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                                            nodeshaView2f.Style = esw
                                        Else
                                            nodeshaView2f.Style = esr
                                        End If

                                    End If

                                End If

                            End If

                        End If
                        ' The BP2 leaf shows this object's current scaled_txt, whatever the
                        ' counterpart check decided.
                        cell = New Cell
                        cell.Text = scaled_txt
                        nodeshaView2f.Expanded = True
                        nodeshaView2f.Cells.Add(cell)
                        nodeshaView2.Nodes.Add(nodeshaView2f)
                        nodesha.Nodes.Add(nodeshaView2)
                    End If

                Else ' se non ho array con assi condivisi e gli assi della variabile gestita/ memorizzata nel oggetto 
                    ' Without shared axes, the axis texts come from the object itself: riga(3) for
                    ' BP or BP1 here, and riga(4) for BP2 below.
                    laAsseCondiviso = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).riga(3)
                    scaled_txt = laAsseCondiviso.Scaling.Show(bar_txt, ",")
                    laAsseCondiviso = Nothing

                    Dim nodeshaBpb As New Node
                    nodeshaBpb.DragDropEnabled = False
                    nodeshaBpb.Style = esvar
                    cell = New Cell
                    If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 1 Then
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If

                    nodeshaBpb.Expanded = True
                    nodeshaBpb.Cells.Add(cell)

                    ' The BP/BP1 leaf is coloured by comparing it with riga(3) of the counterpart
                    ' itself, since neither object refers to separate axis objects on this path.
                    Dim nodeshaBpbs As New Node
                    nodeshaBpbs.DragDropEnabled = False
                    If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                        nodeshaBpbs.Style = esw
                    Else
                        If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                            nodeshaBpbs.Style = esw
                        Else
                            Dim laAsseCondiviso_c As RigaClassFromDatabase
                            laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).riga(3)
                            Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                            laAsseCondiviso_c = Nothing
                            ' An exact string match gives cyan and anything else gives coral, as
                            ' in the other branches.
                            If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                                nodeshaBpbs.Style = esw
                            Else
                                nodeshaBpbs.Style = esr
                            End If

                        End If

                    End If

                    cell = New Cell
                    cell.Text = scaled_txt
                    nodeshaBpbs.Expanded = True
                    nodeshaBpbs.Cells.Add(cell)
                    nodeshaBpb.Nodes.Add(nodeshaBpbs)
                    ' The BP/BP1 header is attached after its leaf, which keeps the variable, then
                    ' BP, then BP2 order under nodesha.
                    nodesha.Nodes.Add(nodeshaBpb)

                    If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim = 2 Then

                        ' For 2-D objects the second axis comes from this object's riga(4).
                        laAsseCondiviso = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).riga(4)

                        scaled_txt = laAsseCondiviso.Scaling.Show(bar_txt, ",")

                        laAsseCondiviso = Nothing

                        Dim nodeshaView2 As New Node
                        nodeshaView2.DragDropEnabled = False
                        ' The BP2 header reuses the header style, matching the shared-axis path,
                        ' so both paths look the same in the tree.
                        nodeshaView2.Style = esvar
                        cell = New Cell
                        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_BP2", Nothing)

                        nodeshaView2.Expanded = True
                        nodeshaView2.Cells.Add(cell)

                        Dim nodeshaView2f As New Node
                        nodeshaView2f.DragDropEnabled = False
                        If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                            nodeshaView2f.Style = esw
                        Else
                            If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                                nodeshaView2f.Style = esw
                            Else
                                Dim laAsseCondiviso_c As RigaClassFromDatabase
                                ' The counterpart is read at the same riga(4), so the second axis
                                ' is compared with the counterpart's second axis.
                                laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).riga(4)
                                Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                                laAsseCondiviso_c = Nothing
                                If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                                    nodeshaView2f.Style = esw
                                Else
                                    nodeshaView2f.Style = esr
                                End If

                            End If

                        End If
                        cell = New Cell
                        cell.Text = scaled_txt
                        nodeshaView2f.Expanded = True
                        nodeshaView2f.Cells.Add(cell)
                        nodeshaView2.Nodes.Add(nodeshaView2f)
                        ' The BP2 header is added last, so it appears below BP1 in the content
                        ' section.
                        nodesha.Nodes.Add(nodeshaView2)
                    End If

                End If


            End If

        Else
            'non ho array di punti
            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipo = 1 Then  'strings class
                ' Objects that are not point arrays get a content section only when tipo is 1. For
                ' any other tipo, nodesha is never attached and only the later sections can
                ' appear.
                ApplicationState.CalibrationEditors(pagg).RootNode.Nodes.Add(nodesha)
                Dim laAsseCondiviso As RigaClassFromDatabase
                laAsseCondiviso = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).riga(2)
                ' The tipo 1 object shows a single variable entry formatted from its riga(2).
                scaled_txt = laAsseCondiviso.Scaling.Show(bar_txt, ",")
                laAsseCondiviso = Nothing

                Dim nodeshaBp As New Node
                nodeshaBp.DragDropEnabled = False
                nodeshaBp.Style = esvar
                cell = New Cell
                ' The header uses the same RELATIONS_VARIABLE text as the non-shared array path,
                ' so both show their variable under the same label.
                cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_VARIABLE", Nothing)

                nodeshaBp.Expanded = True
                nodeshaBp.Cells.Add(cell)


                Dim nodeshaBpf As New Node
                nodeshaBpf.DragDropEnabled = False
                ' The colouring follows the same rule. A counterpart with a different tipondim is
                ' not compared, and otherwise the two riga(2) texts are compared.
                If ogg_comp = -1 Then  'se non ho nessun oggetto di confronto
                    nodeshaBpf.Style = esw
                Else
                    If ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).tipondim <> ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipondim Then ' se l'oggetto di conforto non ha np la matrice
                        nodeshaBpf.Style = esw
                    Else
                        Dim laAsseCondiviso_c As RigaClassFromDatabase
                        ' The counterpart's text comes from its own riga(2), formatted with its
                        ' own numeric-type text.
                        laAsseCondiviso_c = ApplicationState.Calibrations(index_pg).OGGETTI_ARRAY(ogg_comp).riga(2)
                        Dim bar_txt_cc As String = laAsseCondiviso_c.Scaling.Show(bar_txt_c, ",")
                        laAsseCondiviso_c = Nothing
                        If StrComp(scaled_txt, bar_txt_cc) = 0 Then
                            nodeshaBpf.Style = esw
                        Else
                            nodeshaBpf.Style = esr
                        End If

                    End If

                End If
                ' The leaf shows this object's text and hangs under the variable header, which is
                ' then attached to nodesha.
                cell = New Cell
                cell.Text = scaled_txt
                nodeshaBpf.Expanded = True
                nodeshaBpf.Cells.Add(cell)
                nodeshaBp.Nodes.Add(nodeshaBpf)
                nodesha.Nodes.Add(nodeshaBp)

            End If

        End If
        '********************************************************************************************************
        '          NODI PER 2/ARRAY DI PUNTI DI CONTENUTO
        '********************************************************************************************************
        Select Case ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).tipo
            ' Only objects of tipo 60 or 61 get the arrays section. It lists every object on the
            ' page that uses this object as one of its shared axes.
            Case 60, 61
                Dim nodeshacont As New Node
                nodeshacont.DragDropEnabled = False
                nodeshacont.Style = essh
                cell = New Cell
                cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_ARRAYS", Nothing)

                nodeshacont.Expanded = True
                nodeshacont.Cells.Add(cell)
                ' The arrays header is attached to the root before its entries are added. It
                ' appears even when no object on the page refers to this one.
                ApplicationState.CalibrationEditors(pagg).RootNode.Nodes.Add(nodeshacont)
                Dim m As Integer
                ' The scan covers indices 1 through num_oggetti of the same page, so index 0 is
                ' never examined.
                For m = 1 To ApplicationState.Calibrations(pagg).num_oggetti
                    Select Case ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).tipo
                        Case 62, 64, 67 ' asse condiviso
                            ' Types 62, 64 and 67 have one shared axis. The object is listed when
                            ' the FactoryName of the object at its Bp1SharedAxes_Index equals this
                            ' object's FactoryName.
                            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).Bp1SharedAxes_Index).FactoryName = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).FactoryName Then
                                Dim nodeconts As New Node
                                nodeconts.DragDropEnabled = False
                                nodeconts.Style = essh
                                cell = New Cell
                                ' The entry shows the referencing array's name, not this axis
                                ' object's name, so a user sees which arrays depend on it.
                                cell.Text = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                                Dim tooltipInfo As New DevComponents.DotNetBar.SuperTooltipInfo
                                tooltipInfo.Color = DevComponents.DotNetBar.eTooltipColor.Yellow
                                tooltipInfo.BodyText = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
                                ' Each listed array gets its own tooltip with its description,
                                ' attached through the same editor's tooltip provider as the root.
                                ApplicationState.CalibrationEditors(pagg).GetSuperTooltip().SetSuperTooltip(nodeconts, tooltipInfo)
                                nodeconts.Cells.Add(cell)
                                nodeshacont.Nodes.Add(nodeconts)
                            End If
                        Case 63, 65, 68 ' due assi condivisi
                            ' Types 62, 64 and 67 test one axis, but types 63, 65 and 68 test two.
                            ' Both of these objects' axis indexes are tested independently against
                            ' this object.
                            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).Bp1SharedAxes_Index).FactoryName = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).FactoryName Then
                                Dim nodeconts As New Node
                                nodeconts.DragDropEnabled = False
                                nodeconts.Style = essh
                                cell = New Cell
                                cell.Text = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                                Dim tooltipInfo As New DevComponents.DotNetBar.SuperTooltipInfo
                                tooltipInfo.Color = DevComponents.DotNetBar.eTooltipColor.Yellow
                                tooltipInfo.BodyText = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
                                ApplicationState.CalibrationEditors(pagg).GetSuperTooltip().SetSuperTooltip(nodeconts, tooltipInfo)
                                nodeconts.Cells.Add(cell)
                                nodeshacont.Nodes.Add(nodeconts)
                            End If
                            ' Because the second test is not an Else, an array whose two axes both
                            ' resolve to objects with this FactoryName is listed twice, once for
                            ' each axis.
                            If ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).Bp2SharedAxes_Index).FactoryName = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).FactoryName Then
                                Dim nodeconts As New Node
                                nodeconts.DragDropEnabled = False
                                nodeconts.Style = essh
                                cell = New Cell
                                cell.Text = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
                                Dim tooltipInfo As New DevComponents.DotNetBar.SuperTooltipInfo
                                tooltipInfo.Color = DevComponents.DotNetBar.eTooltipColor.Yellow
                                tooltipInfo.BodyText = ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(m).DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
                                ' The second entry gets its own tooltip, although its text and
                                ' description are the same as the first entry's.
                                ApplicationState.CalibrationEditors(pagg).GetSuperTooltip().SetSuperTooltip(nodeconts, tooltipInfo)
                                nodeconts.Cells.Add(cell)
                                nodeshacont.Nodes.Add(nodeconts)
                            End If

                    End Select
                Next m
        End Select

        ' The groups section is always added, after the content and arrays sections, so it is the
        ' last child of the root.
        Dim nodeshadd As New Node
        nodeshadd.DragDropEnabled = False
        nodeshadd.Style = esg
        cell = New Cell
        cell.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "RELATIONS_GROUPS", Nothing)
        nodeshadd.Expanded = True
        nodeshadd.Cells.Add(cell)
        ApplicationState.CalibrationEditors(pagg).RootNode.Nodes.Add(nodeshadd)
        Dim n As Integer
        For Each n In ApplicationState.Calibrations(pagg).OGGETTI_ARRAY(ogg).groupNList
            ' Only positive group numbers are shown, and zero or negative entries in groupNList
            ' are skipped. A duplicated number yields a duplicated node.
            If n > 0 Then
                Dim nodegrs As New Node
                nodegrs.DragDropEnabled = False
                nodegrs.Style = esg
                cell = New Cell
                ' The group's name is read from GRUPPI_ARRAY of the same page, at the shared
                ' language offset.
                cell.Text = ApplicationState.Calibrations(pagg).GRUPPI_ARRAY(n).nome(ApplicationState.LanguageIndex + 1)
                nodegrs.Cells.Add(cell)
                nodeshadd.Nodes.Add(nodegrs)
            End If
        Next

        ' The tree is redrawn once, after every node and style is in place, instead of once per
        ' added node.
        ApplicationState.CalibrationEditors(pagg).AlberoMappa.Refresh()
    End Sub

End Module
End Namespace
