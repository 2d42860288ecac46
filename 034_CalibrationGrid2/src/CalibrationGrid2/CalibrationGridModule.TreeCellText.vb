' Builds the text shown for calibration objects and writes it into the per-page group/object tree,
' and also derives a raw axis range and prompts for a length-limited name. GetObjectTypeLabel
' turns an object's numeric type code into a label taken from the "frmWinEditor" menu texts,
' adding width and variant details only when ApplicationState.DetailLevel is 1.
' UpdateGroupCellText picks the first root node of a page's tree and hands it to
' SetCellTextRecursive, which walks every descendant and rewrites the named cell of each Normal
' node whose ObjectIndex matches; ApplyCellStyleRecursive does the same walk and also recolours
' the cell. All of them read shared ApplicationState collections indexed by page number.
Imports LandaVik.StringModule
Imports GallaNor
Imports GallaNor.EvneZa
Imports LandaVik.SignedDoubleModule
Imports LandaVik.BytesBufferHexadecimalStringAsciiModule
Imports LandaVik.IniFileAPIModule
Imports IxneLor.InfoBoxModule
Imports App.Menus
Imports App.State
Imports InputDialogs
Imports CalibrationTreeView

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    '''  Generazione stringa descrittiva oggetto
    ''' </summary>
    Public Function GetObjectTypeLabel(ByVal nPag As Integer, ByVal nObj As Integer) As String
        ' The descriptor is looked up by page and object index with no bounds check, so both
        ' indexes must already be valid for ApplicationState.Calibrations.
        Dim ador As OggettoDescrittoreClass
        ador = ApplicationState.Calibrations(nPag).OGGETTI_ARRAY(nObj)

        ' Apart from the codes passed to GetObjectDisplayText, the labels are built here. At any
        ' DetailLevel other than 1, only the bare menu label (shared axis, curve or map) is
        ' returned. Codes come in 8-bit and 16-bit pairs that differ only in the width suffix:
        ' 60/61, 2/4, 62/64, 3/5, 63/65, 72/74 and 73/75.
        Select Case ador.tipo
            Case 1,
                6,
                9,
                12,
                13,
                14,
                15,
                16,
                17,
                18,
                19,
                20,
                22,
                23,
                24,
                25,
                26,
                27,
                28,
                29,
                30
                ' For these codes the label comes entirely from GetObjectDisplayText, so
                ' DetailLevel and Signed are not consulted here.
                Return GetObjectDisplayText(nPag, nObj)
            Case 60
                Dim s As String
                ' The Signed flag picks between the Int and UInt prefixes. For example, a signed
                ' type 60 at DetailLevel 1 yields the SHAREDAXIS text followed by " Int8".
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "SHAREDAXIS", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                End If
                Return s
            Case 61
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "SHAREDAXIS", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                End If
                Return s
            Case 2
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                End If
                Return s
            Case 4
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                End If
                Return s
            Case 62
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    ' The USESSHAREDAXIS text goes after the width, so a signed type 62 at detail
                    ' level 1 reads as the curve label, " Int8", then that text, with one space
                    ' between each part.
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 64
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 3
                Dim s As String
                Dim s3 As String
                ' The 3D marker is kept in s, apart from s3, so that it is always appended after
                ' the width. A signed type 3 with ThreeD_type set at detail level 1 gives the map
                ' label, then " Int8 - 3D". Only codes 3 and 5 ever get this marker.
                s = ""
                s3 = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s3 = s3 & " Int8"
                    Else
                        s3 = s3 & " UInt8"
                    End If
                    If ador.ThreeD_type Then s = " - 3D"
                End If
                Return s3 & s
            Case 5
                Dim s As String
                Dim s3 As String
                s = ""
                s3 = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s3 = s3 & " Int16"
                    Else
                        s3 = s3 & " UInt16"
                    End If
                    If ador.ThreeD_type Then s = " - 3D"
                End If
                Return s3 & s
            Case 63

                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 65
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 7
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    ' Codes 7, 67, 8 and 68 have only 8-bit forms here, and they add the
                    ' STEPPEDLINE text after the width.
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "STEPPEDLINE", Nothing)
                End If
                Return s
            Case 67
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    ' When both texts are added, STEPPEDLINE comes before USESSHAREDAXIS.
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "STEPPEDLINE", Nothing) & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 8
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "STEPPEDLINE", Nothing)
                End If
                Return s
            Case 68
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "STEPPEDLINE", Nothing) & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return s
            Case 72
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    ' Codes 72 to 75 add the NOAXIS text after the width.
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return s
            Case 74

                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "CURVE", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return s
            Case 73
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int8"
                    Else
                        s = s & " UInt8"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return s
            Case 75
                Dim s As String
                s = MenuTextHelper.GetMenuItemText("frmWinEditor", "MAP", Nothing)
                If ApplicationState.DetailLevel = 1 Then
                    If ador.Signed Then
                        s = s & " Int16"
                    Else
                        s = s & " UInt16"
                    End If
                    s = s & " " & MenuTextHelper.GetMenuItemText("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return s
            Case Else
                ' Any type code not listed above gives an empty label rather than an error.
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The cell named by CampoDescrizione is set to testo. The node tooltip becomes testoQuadro
    ''' when one is given, otherwise testo itself.
    ''' </summary>
    Sub UpdateGroupCellText(ByVal nPag As Integer, ByVal nObj As Integer, ByVal CampoDescrizione As String, ByVal testo As String, Optional ByVal testoQuadro As String = Nothing)

        Dim nodo As DevComponents.AdvTree.Node

        Dim testoReale As String

        testoReale = testo
        If Not testoQuadro Is Nothing Then
            testoReale = testoQuadro
        End If

        'Si cerca sempre sull'albero partendo dal primo nodo
        If ApplicationState.CalibrationEditors(nPag).ElencoGruppiEOggettiTreeDEV.Nodes.Count <= 0 Then
            ' An empty tree means there is nothing to update, and Nodes(0) below would fail, so
            ' the method returns early.
            Exit Sub
        End If

        ' Only the descendants of this first root node are searched. The root itself and any other
        ' root nodes are never passed to the recursive walk.
        nodo = ApplicationState.CalibrationEditors(nPag).ElencoGruppiEOggettiTreeDEV.Nodes(0)

        SetCellTextRecursive(nPag, nObj, nodo, CampoDescrizione, testo, testoReale)

    End Sub

    ''' <summary>
    ''' This walks the same way as SetCellTextRecursive, and for each matching node it also sets the
    ''' normal-state text colour to c1 and the back colour to c2. The tooltip is changed only when
    ''' TooltipText is not Nothing.
    ''' </summary>
    Sub ApplyCellStyleRecursive(ByVal nPag As Integer, ByVal nObj As Integer, ByVal nodo As DevComponents.AdvTree.Node, ByVal CampoDescrizione As String, ByVal testo As String, ByVal c1 As System.Drawing.Color, ByVal c2 As System.Drawing.Color, Optional ByVal TooltipText As String = Nothing)

        For Each nd As DevComponents.AdvTree.Node In nodo.Nodes
            ' Every child's DataKey is read as a CalibrationTreeBuilder.NodeTag. Only Normal nodes
            ' are compared with nObj; other kinds are skipped but still descended into.
            Dim info As CalibrationTreeBuilder.NodeTag = nd.DataKey
            If info.Kind = CalibrationTreeBuilder.NodeKind.Normal Then
                If info.ObjectIndex = nObj Then
                    nd.Cells(CampoDescrizione).Text = testo
                    If Not TooltipText Is Nothing Then
                        nd.Tooltip = TooltipText
                    End If
                    nd.Cells(CampoDescrizione).StyleNormal.TextColor = c1
                    nd.Cells(CampoDescrizione).StyleNormal.BackColor = c2
                End If
            End If
            ' The recursion runs for every child, matched or not, so all nodes that carry the same
            ' object index anywhere below are updated.
            ApplyCellStyleRecursive(nPag, nObj, nd, CampoDescrizione, testo, c1, c2, TooltipText)
        Next
    End Sub

    ''' <summary>
    ''' This is a depth-first walk over all descendants of nodo, not including nodo itself. Each
    ''' Normal node whose ObjectIndex equals nObj gets the named cell's text replaced. An existing
    ''' tooltip is left alone when TooltipText is Nothing.
    ''' </summary>
    Sub SetCellTextRecursive(ByVal nPag As Integer, ByVal nObj As Integer, ByVal nodo As DevComponents.AdvTree.Node, ByVal CampoDescrizione As String, ByVal testo As String, Optional ByVal TooltipText As String = Nothing)

        For Each nd As DevComponents.AdvTree.Node In nodo.Nodes
            Dim info As CalibrationTreeBuilder.NodeTag = nd.DataKey
            If info.Kind = CalibrationTreeBuilder.NodeKind.Normal Then
                Dim info1 As CalibrationTreeBuilder.NodeTag = nd.DataKey
                If info1.ObjectIndex = nObj Then
                    nd.Cells(CampoDescrizione).Text = testo
                    If Not TooltipText Is Nothing Then
                        nd.Tooltip = TooltipText
                    End If
                End If
            End If
            ' Recursing whether or not the node matched lets duplicates of the same object in
            ' several groups all receive the new text.
            SetCellTextRecursive(nPag, nObj, nd, CampoDescrizione, testo, TooltipText)
        Next
    End Sub
    '_________________Leggere i Min e i Max senza i dati predefiniti per la scala del RAW
    Public Sub ComputeAxisRange(ByRef rF As RigaClassFromDatabase, ByRef eMin As Double, ByRef eMax As Double, ByRef eSpanUnitario As Double, ByVal NewDef As Boolean, signed As Boolean, zz As Byte)
        ' Only the raw minimum and maximum are used. The ULong world outputs are filled by
        ' MinMaxIngCalcolato and then dropped.
        Dim MinRawTmp As Double, MaxRawTmp As Double  'Niente per world
        Dim MinWorldTmp As ULong, MaxWorldTmp As ULong
        MinMaxIngCalcolato(rF.Scaling, zz, 0, NewDef, signed, MinRawTmp, MaxRawTmp, MinWorldTmp, MaxWorldTmp) 'Niente  per world
        ' The raw limits go through FORMATTA_VALORE with the row's Format and back through Val. So
        ' eMin and eMax are the numbers read from that formatted text, not the unformatted
        ' results.
        eMin = Val(FORMATTA_VALORE(MinRawTmp, DirectCast(rF, RigaClass).Format))
        eMax = Val(FORMATTA_VALORE(MaxRawTmp, DirectCast(rF, RigaClass).Format))
        ' The per-step span divides the range by MAXBYTEWORD(zz). For example, if that returned
        ' 250, eMin 0 and eMax 100 would give 0.4. A zero divisor gives an infinite or NaN Double
        ' rather than an exception.
        eSpanUnitario = (eMax - eMin) / MAXBYTEWORD(zz)
    End Sub
    '_______________________________
    Public Sub FitDescriptorName(ByRef nm As String, ByVal Nomedefault As String, ByVal o As OggettoDescrittoreClassFromDatabase, ByVal nMaxChar As Integer, ByRef trovato As Boolean, Optional ByVal noident As Boolean = False, Optional ByVal msgcustom As String = "")
        Dim msgSource As String, msg As String, s As String, nt As String, nomeout As String
        trovato = False
        msgSource = nm
        ' Str puts a leading space before positive numbers, and Trim removes it. For example,
        ' Nomedefault "Name" with nMaxChar 8 gives the prompt "Name (8)".
        msg = Nomedefault & " (" & Trim(Str(nMaxChar)) & ")"
        ' The input box caption uses the object's identifier for the current language, read at
        ' LanguageIndex + 1, and the object's notes are shown alongside.
        s = DirectCast(o, OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
        nt = DirectCast(o, OggettoDescrittoreClass).Notes

        nomeout = msgSource
        If Not noident Then
            ' The prompt repeats while the answer is longer than nMaxChar, and each retry is
            ' pre-filled with the answer cut to nMaxChar. Typing "ENGINE_SPEED" with a limit of 8
            ' brings the box back showing "ENGINE_S".
            Do
                If Len(nomeout) > nMaxChar Then
                    nomeout = Left(nomeout, nMaxChar)
                End If
                Dim risposta As String = InputBoxHelper.ShowInputBox(msg, s, nt, nomeout, trovato, False, False, False, ApplicationState.InputBoxState)
                ' When trovato comes back True, the answer is accepted at once and the length
                ' check is skipped for it.
                If trovato Then
                    msgSource = risposta
                    Exit Do
                End If
                msgSource = risposta
                nomeout = msgSource
            Loop While Len(msgSource) > nMaxChar
        Else
            ' With noident set, no dialog is shown. The text comes from msgcustom, cut to
            ' nMaxChar, and replaces nm even when msgcustom is empty.
            msgSource = msgcustom
            If Len(msgSource) > nMaxChar Then
                msgSource = Left(msgSource, nMaxChar)
            End If
        End If

        ' After this line, trovato is True whenever the final name equals the incoming nm, as well
        ' as when the dialog itself set it. nm is always overwritten with the result.
        If nm = msgSource Then trovato = True
        nm = msgSource
    End Sub

End Module
End Namespace
