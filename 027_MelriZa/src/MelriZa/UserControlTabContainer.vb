' Manages a page of tabbed documents: DotNetBarManager1 holds document bars that are docked into
' DockSite9, and each tab is a DockContainerItem whose Control is a ScreenContent identified by
' its window index. New bars get a running "BarN" name, the control's back colour and a font sized
' from the display scale factor. The tab-closing handlers remove a bar once its last tab goes, and
' the lookup functions map a window index back to its bar, its item or its bar position. Layouts
' are saved and loaded through the manager, and three recursive routines walk an array of layout
' text lines: one blanks dockcontainer wrappers that hold a single child, one inserts order
' attributes, and one re-docks bars relative to each other from those orders and orientations.
Imports DevComponents.DotNetBar
Imports LandaVik.StringModule
Imports GallaNor.CommonModuleAC
Imports GallaNor
Imports AppState

Namespace MelriZa
Public Class UserControlTabContainer

    Private currentNItems As Integer = 0

    ''' <summary>
    ''' Running counter behind the "BarN" names given to new bars; it is incremented before each
    ''' name, so the first bar after a reset is Bar1. Only EliminoTutteLeDockBar resets it.
    ''' </summary>
    Private nBarCreated As Integer = 0

    ''' <summary>
    ''' Back colour given to every bar this control creates.
    ''' </summary>
    Private myBackColor As Color

    ''' <summary>
    ''' Back colour applied to both gradient ends of DockSite9 when tabbed documents are activated.
    ''' </summary>
    Private myBackColor2 As Color

    ''' <summary>
    ''' Resets the page to exactly one empty document bar. All bars are removed first, which also
    ''' restarts the counter so the new bar is named Bar1; the bar is then styled, hooked to the
    ''' per-bar closing handler and docked into DockSite9's document area.
    ''' </summary>
    Public Sub AttivaDocumentiTabbati()
        EliminoTutteLeDockBar()

        Dim myBar As Bar
        myBar = DevComponents.DotNetBar.BarUtilities.CreateDocumentBar
        nBarCreated += 1
        myBar.Name = "Bar" & nBarCreated.ToString
        myBar.BackColor = myBackColor
        ' Keeps the font family and replaces only the size, computed from the current display
        ' scale factor; the site's font is set the same way before docking.
        myBar.Font = New Font(myBar.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
        ' The per-bar handler lets the closing tab be removed and drops the bar when that tab was
        ' its only one.
        AddHandler myBar.DockTabClosing, AddressOf DockSite9_DockTabClosing_New
        DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
        DockSite9.GetDocumentUIManager().Dock(myBar)


        DockSite9.BackColor = myBackColor2
        DockSite9.BackColor2 = myBackColor2
        ' This is a shared setting on BarUtilities, so it affects every DotNetBar bar in the
        ' process, not only this control.
        DevComponents.DotNetBar.BarUtilities.AlwaysGenerateAccessibilityFocusEvent = True



        ' A count above one means bars remain besides the new one; the count is only printed for
        ' debugging.
        If DotNetBarManager1.Bars.Count > 1 Then
            SuperDebugPrint(CStr(DotNetBarManager1.Bars.Count))
        End If
    End Sub

    ''' <summary>
    ''' Removes every bar from the manager, highest index first so that each RemoveAt hits a valid
    ''' index. It then restarts the name counter so the next created bar is Bar1.
    ''' </summary>
    Public Sub EliminoTutteLeDockBar()

        Do While DotNetBarManager1.Bars.Count > 0
            DotNetBarManager1.Bars.RemoveAt(DotNetBarManager1.Bars.Count - 1)
        Loop

        nBarCreated = 0
    End Sub

    ''' <summary>
    ''' Returns the first document-side bar whose Name equals barName. Bars docked elsewhere are
    ''' ignored, and Nothing comes back when none matches.
    ''' </summary>
    Public Function GetBarByName(barName As String) As Bar
        Dim b As Bar
        For brw As Integer = 0 To DotNetBarManager1.Bars.Count - 1
            b = DotNetBarManager1.Bars(brw)
            If b.DockSide = eDockSide.Document And b.Name = barName Then
                Return b
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Counts document-side bars that hold at least one tab. Empty bars and bars docked outside the
    ''' document area are not counted, so three document bars with 2, 0 and 1 tabs give 2.
    ''' </summary>
    Public Function GetUsedBarCount() As Integer
        Dim cntr = 0

        Dim b As Bar
        For brw As Integer = 0 To DotNetBarManager1.Bars.Count - 1
            b = DotNetBarManager1.Bars(brw)
            If b.DockSide = eDockSide.Document Then
                If b.Items.Count > 0 Then
                    cntr += 1
                End If
            End If
        Next
        Return cntr
    End Function

    ''' <summary>
    ''' Renames every bar in the manager, whatever its dock side, to Bar1, Bar2 and so on, by its
    ''' 0-based position plus one. nBarCreated is left untouched, so the next created bar continues
    ''' the old count.
    ''' </summary>
    Public Sub RenameBars()
        Dim b As Bar
        For brw As Integer = 0 To DotNetBarManager1.Bars.Count - 1
            b = DotNetBarManager1.Bars(brw)
            b.Name = "Bar" & (brw + 1).ToString
        Next

    End Sub

    ''' <summary>
    ''' Returns the first document-side bar in collection order. When there is none, it creates,
    ''' styles and docks a new one exactly as AttivaDocumentiTabbati does, without removing any
    ''' existing bars.
    ''' </summary>
    Public Function GetFirstDocumentBar() As Bar
        Dim b As Bar
        For Each b In DotNetBarManager1.Bars
            If b.DockSide = eDockSide.Document Then
                Return b
            End If
        Next
        Dim myBar As Bar
        myBar = DevComponents.DotNetBar.BarUtilities.CreateDocumentBar
        nBarCreated += 1
        myBar.Name = "Bar" & nBarCreated.ToString
        myBar.BackColor = myBackColor
        myBar.Font = New Font(myBar.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
        AddHandler myBar.DockTabClosing, AddressOf DockSite9_DockTabClosing_New
        DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
        DockSite9.GetDocumentUIManager().Dock(myBar)

        Return myBar


    End Function

    ''' <summary>
    ''' Adds document bars until the manager holds barcount bars in total, counting bars of any dock
    ''' side. For example, with 1 bar and barcount 3, two bars are added with names continuing from
    ''' nBarCreated; with barcount at or below the current count nothing happens.
    ''' </summary>
    Public Sub CreateNBars(barcount As Integer)

        Do While DotNetBarManager1.Bars.Count < barcount


            Dim myBar As Bar
            myBar = DevComponents.DotNetBar.BarUtilities.CreateDocumentBar
            nBarCreated += 1
            myBar.Name = "Bar" & nBarCreated.ToString
            myBar.BackColor = myBackColor
            myBar.Font = New Font(myBar.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
            AddHandler myBar.DockTabClosing, AddressOf DockSite9_DockTabClosing_New
            DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
            DockSite9.GetDocumentUIManager().Dock(myBar)

        Loop

    End Sub


    ''' <summary>
    ''' Attached to each bar this control creates. Setting RemoveDockTab lets the closing tab be
    ''' taken out, and a count of 1 means the closing tab is the bar's last one, so the whole bar is
    ''' removed from the manager rather than left empty.
    ''' </summary>
    Private Sub DockSite9_DockTabClosing_New(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.DockTabClosingEventArgs)
        e.RemoveDockTab = True
        Dim myBar As DevComponents.DotNetBar.Bar = CType(sender, Bar)

        If myBar.Items.Count = 1 Then
            DotNetBarManager1.Bars.Remove(myBar)
        End If
    End Sub


    Private Sub DockSite9_Click(sender As Object, e As EventArgs) Handles DockSite9.Click

    End Sub

    ''' <summary>
    ''' When a bar is docked, each of its tabs is mapped to its window index and the matching
    ''' DisplayState form is told to relayout. Every item must be a DockContainerItem hosting a
    ''' ScreenContent, otherwise the casts throw.
    ''' </summary>
    Private Sub DotNetBarManager1_BarDock(sender As Object, e As EventArgs) Handles DotNetBarManager1.BarDock

        Dim mybar As Bar
        mybar = CType(sender, Bar)
        For Each mybaritem As BaseItem In mybar.Items
            Dim ind As Integer = CType(CType(mybaritem, DockContainerItem).Control, ScreenContent).GetwindowIndex()
            DisplayState.DisplayForms(ind).RelayoutAfterDock(True)
        Next

    End Sub


    Private Sub DotNetBarManager1_DockTabChange(sender As Object, e As DockTabChangeEventArgs) Handles DotNetBarManager1.DockTabChange


    End Sub


    ''' <summary>
    ''' After a tab has closed, the calibration window loader runs its startup checks again.
    ''' </summary>
    Private Sub DotNetBarManager1_DockTabClosed(sender As Object, e As DockTabClosingEventArgs) Handles DotNetBarManager1.DockTabClosed
        Dim indice As Integer = CType(e.DockContainerItem.Control, ScreenContent).GetwindowIndex()
        Dim a As New FormClosedEventArgs(CloseReason.UserClosing)
        ControlConfiguration.CalibrationWindowLoader.RunStartupChecks()
    End Sub

    ''' <summary>
    ''' Before a tab closes, the calibration loader is notified first, then the bar holding that
    ''' window is looked up. If the closing tab is its only item, the item and then the bar are
    ''' removed so that no empty bar stays docked; a window found in no bar leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub DotNetBarManager1_DockTabClosing(sender As Object, e As DockTabClosingEventArgs) Handles DotNetBarManager1.DockTabClosing
        Dim indice As Integer = CType(e.DockContainerItem.Control, ScreenContent).GetwindowIndex()
        ControlConfiguration.CalibrationWindowLoader.OnDockTabClosing(sender, e)
        Dim mybar As Bar = GetBarFromWindowIndex(indice)
        If Not (mybar Is Nothing) Then
            If mybar.Items.Count = 1 Then
                mybar.Items.RemoveAt(0)
                DotNetBarManager1.Bars.Remove(mybar)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans document-side bars in collection order and returns the first one with a tab whose
    ''' ScreenContent has the given window index, or Nothing when no tab matches.
    ''' </summary>
    Public Function GetBarFromWindowIndex(finestra As Integer) As Bar
        Dim b As Bar
        For Each b In DotNetBarManager1.Bars
            If b.DockSide = eDockSide.Document Then
                For Each barItem As BaseItem In b.Items
                    Dim ind As Integer = CType(CType(barItem, DockContainerItem).Control, ScreenContent).GetwindowIndex()
                    If finestra = ind Then ' trovata
                        Return b
                    End If
                Next
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Same scan as GetBarFromWindowIndex, but returns the matching tab item itself, or Nothing
    ''' when no document bar holds that window.
    ''' </summary>
    Public Function GetDockItemFromWindowIndex(finestra As Integer) As DockContainerItem

        For Each b As Bar In DotNetBarManager1.Bars
            If b.DockSide = eDockSide.Document Then
                For Each barItem As BaseItem In b.Items
                    Dim ind As Integer = CType(CType(barItem, DockContainerItem).Control, ScreenContent).GetwindowIndex()
                    If finestra = ind Then ' trovata
                        Try
                            Return CType(barItem, DockContainerItem)
                        Catch ex As Exception
                            Return Nothing
                        End Try

                    End If
                Next
            End If
        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Returns the 0-based position in the manager's Bars collection, counting bars of every dock
    ''' side, of the first document bar holding the window. When no bar holds it, the result is 1.
    ''' </summary>
    Public Function GetBarIndexFromWindowIndex(finestra As Integer) As Integer
        For brw = 0 To DotNetBarManager1.Bars.Count - 1
            Dim b As Bar = DotNetBarManager1.Bars(brw)
            If b.DockSide = eDockSide.Document Then
                For Each barItem As BaseItem In b.Items
                    Dim ind As Integer = CType(CType(barItem, DockContainerItem).Control, ScreenContent).GetwindowIndex()
                    If finestra = ind Then ' trovata
                        Return brw
                    End If
                Next
            End If
        Next

        Return 1
    End Function

    ''' <summary>
    ''' Recursive pass over layout lines starting at x. The first &lt;dockcontainer line met is this
    ''' frame's own container; each later one is a nested container, counted in mywindows and
    ''' handled by a recursive call, while &lt;barcontainer lines are counted in bardaeliminare. At
    ''' the closing tag the frame stops and sets x to that line, so the caller's loop resumes after
    ''' it. Edits to elements of b reach the caller, because the array object is shared even though
    ''' it is passed ByVal.
    ''' </summary>
    Private Sub Dock2YDockBar(ByVal b() As String, ByRef x As Integer)

        ' Tutto questo serve per eliminare le finestre ridondanti piu' che altro!
        ' e' il primo mattone
        Dim nomecontrollo As String = ""
        Dim Outlen As Integer = 0
        Dim OutPos As Integer = 0
        Dim gigi As Boolean
        Dim pnt As Integer = 0
        Dim bardaeliminare As Integer = 0


        Dim optionwidth As Integer = 0
        Dim optionheight As Integer = 0

        Dim mywindows As Integer
        Dim i As Integer


        For i = x To UBound(b)

            If b(i).Trim.StartsWith("<dockcontainer ") Then

                pnt = i
                ' Val turns the text after w=" into a number, giving 0 when it does not start with
                ' digits. This also runs for nested container lines, so at the closing tag the
                ' width and height are those of the last container line parsed in this frame.
                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " w=" & Virgolette(),
                                                Virgolette(),
                                                nomecontrollo,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)
                optionwidth = CInt(Val(nomecontrollo))

                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " h=" & Virgolette(),
                                                Virgolette(),
                                                nomecontrollo,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)
                optionheight = CInt(Val(nomecontrollo))

                ' The first container line is the frame's own: its line is remembered in pnt and
                ' the child counts start from zero.
                If Not gigi Then
                    ' devo cancellare questo control e non allargare il pnt
                    ' *******************************************************************************
                    ' **************************   ATTENZIONE   ****************************************
                    ' *******************************************************************************

                    gigi = True
                    bardaeliminare = 0
                    mywindows = 0
                Else
                    mywindows += 1
                    ' The recursion starts on this same line, takes it as its own container and
                    ' returns with i on its closing tag, so that container's contents are not
                    ' counted again here.
                    Dock2YDockBar(b, i)

                End If

            ElseIf b(i).Trim.StartsWith("<barcontainer ") Then
                bardaeliminare += 1
            ElseIf b(i).Trim.StartsWith("</dockcontainer>") Then
                ' A sized container with exactly one child, e.g. one barcontainer and no nested
                ' container (1 + 0 = 1), is redundant, so its opening and closing lines are
                ' blanked and the child stands alone. Two or more children keep the container.
                If optionwidth > 0 And optionheight > 0 Then
                    If bardaeliminare + mywindows = 1 Then
                        ' se ne trovo uno e nessuno e' dockcontainer non cancello
                        ' il pannello
                        b(pnt) = ""
                        b(i) = ""
                    End If
                End If
                Exit For
            End If

        Next

        ' If no closing tag was found, i is already past UBound(b) here.
        x = i

    End Sub

    ''' <summary>
    ''' Recursive pass that numbers the children of each dockcontainer. Within one frame, nested
    ''' &lt;dockcontainer lines and &lt;barcontainer lines share a counter that starts at 0, so a
    ''' barcontainer, a dockcontainer and a barcontainer in that order get 0, 1 and 2. The nested
    ''' container's own children are numbered from 0 again by the recursive call, and TestOrder
    ''' later reads these values.
    ''' </summary>
    Private Sub OrderDockBar(ByVal b() As String, ByRef x As Integer)

        ' Tutto questo serve per eliminare le finestre ridondanti piu' che altro!
        ' e' il primo mattone
        Dim nomecontrollo As String = ""
        Dim Outlen As Integer = 0
        Dim OutPos As Integer = 0
        Dim gigi As Boolean
        Dim bargroupn As Integer = 0


        Dim optionwidth As Integer
        Dim optionheight As Integer

        Dim i As Integer


        For i = x To UBound(b)

            If b(i).Trim.StartsWith("<dockcontainer ") Then

                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " w=" & Virgolette(),
                                                Virgolette(),
                                                nomecontrollo,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)
                optionwidth = CInt(Val(nomecontrollo))


                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " h=" & Virgolette(),
                                                Virgolette(),
                                                nomecontrollo,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)
                optionheight = CInt(Val(nomecontrollo))

                If Not gigi Then
                    gigi = True
                Else

                    ' The attribute is inserted only where the text "dockcontainer orientation"
                    ' occurs, that is when orientation is the first attribute: <dockcontainer
                    ' orientation=... becomes <dockcontainer order="1" orientation=....
                    b(i) = b(i).Replace("dockcontainer orientation", "dockcontainer order=" & Virgolette() & bargroupn.ToString & Virgolette() & " orientation")
                    bargroupn += 1

                    ' The recursion starts on this line, takes it as its own container and leaves
                    ' i on its closing tag.
                    OrderDockBar(b, i)

                End If

            ElseIf b(i).Trim.StartsWith("<barcontainer") Then
                ' Same insertion for bar containers, which needs w to be the first attribute:
                ' <barcontainer w="200" ... becomes <barcontainer order="0" w="200" ....
                b(i) = b(i).Replace("barcontainer w", "barcontainer order=" & Virgolette() & bargroupn.ToString & Virgolette() & " w")
                bargroupn += 1
            ElseIf b(i).Trim.StartsWith("</dockcontainer>") Then

                Exit For
            End If

        Next

        x = i

    End Sub

    ''' <summary>
    ''' Recursively re-docks bars from ordered layout lines. The first &lt;dockcontainer line from x
    ''' gives this frame's orientation: "1" means children go below each other, anything else means
    ''' to the right. Bars directly inside the frame are docked one after another along that
    ''' orientation. Nested containers are then handled by recursive calls that get this frame's
    ''' bars, indexed by order, as myFirstBarGroup, and the nested container's own order as
    ''' barGroupIndex, so their first bar can be placed beside a neighbouring sibling.
    ''' </summary>
    Private Sub TestOrder(b() As String, ByRef x As Integer, orientation1 As eOrientation, orientation2 As eOrientation, myFirstBarGroup() As Bar, barGroupIndex As Integer)
        Dim nextLoopLine As Integer
        Dim foundRow As Boolean
        Dim bx1 As Bar = Nothing

        Dim value As String = ""
        Dim Outlen As Integer = 0
        Dim OutPos As Integer = 0
        Dim barcreated As Integer = 0
        Dim i As Integer


        For i = x To UBound(b)

            If b(i).Trim.StartsWith("<dockcontainer") Then
                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " orientation=" & Virgolette(),
                                                Virgolette(),
                                                value,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)

                If value = "1" Then
                    ' in basso
                    orientation2 = eOrientation.Vertical
                Else
                    ' a destra
                    orientation2 = eOrientation.Horizontal
                End If
                foundRow = True
                nextLoopLine = i + 1
                Exit For
            End If

        Next

        ' Without a container line nothing is docked and x stays as passed.
        If Not foundRow Then Exit Sub

        Dim container As Integer = 0
        Dim barwidth As Integer
        Dim barheight As Integer
        Dim barname() As Bar = {}


        Dim bargroupn As Integer = 0
        ' container tracks nesting depth below this frame, so only lines at depth 0 are this
        ' frame's own children; the loop ends at the depth-0 closing tag.
        For i = nextLoopLine To UBound(b)

            If b(i).Trim.StartsWith("<dockcontainer") Then
                container += 1
            ElseIf b(i).Trim.StartsWith("<barcontainer") Then

                ' Order, width and height come from the most recent depth-0 barcontainer and apply
                ' to the bar lines that follow it.
                If container = 0 Then

                    EstrapolaStringaFraDelimitatori(1,
                                                    b(i).Trim,
                                                    " order=" & Virgolette(),
                                                    Virgolette(),
                                                    value,
                                                    Outlen,
                                                    OutPos,
                                                    StringComparison.OrdinalIgnoreCase)

                    bargroupn = CInt(Val(value))

                    EstrapolaStringaFraDelimitatori(1,
                                                    b(i).Trim,
                                                    " w=" & Virgolette(),
                                                    Virgolette(),
                                                    value,
                                                    Outlen,
                                                    OutPos,
                                                    StringComparison.OrdinalIgnoreCase)

                    barwidth = CInt(Val(value))

                    EstrapolaStringaFraDelimitatori(1,
                                                    b(i).Trim,
                                                    " h=" & Virgolette(),
                                                    Virgolette(),
                                                    value,
                                                    Outlen,
                                                    OutPos,
                                                    StringComparison.OrdinalIgnoreCase)
                    barheight = CInt(Val(value))
                End If


            ElseIf b(i).Trim.StartsWith("<bar name=") Then
                If container = 0 Then

                    EstrapolaStringaFraDelimitatori(1,
                                                    b(i).Trim,
                                                    "<bar name=" & Virgolette(),
                                                    Virgolette(),
                                                    value,
                                                    Outlen,
                                                    OutPos,
                                                    StringComparison.OrdinalIgnoreCase)

                    Dim varsrc As String = value
                    SuperDebugPrint(varsrc)


                    If (barname.Length - 1) < bargroupn Then
                        ReDim Preserve barname(bargroupn)
                    End If
                    ' The bar name is read as a 1-based position in the manager's Bars collection,
                    ' so name "3" selects Bars(2), and a non-numeric name makes CInt throw. The
                    ' bar is stored at its order slot, after growing the array if needed.
                    barname(bargroupn) = DotNetBarManager1.Bars(CInt(varsrc) - 1)

                    barcreated += 1


                    If barcreated = 1 Then


                        ' An empty group means this is the outermost frame, so the first bar is
                        ' simply docked into the document area.
                        If myFirstBarGroup.Length = 0 Then
                            ' nessuna barra creata in precedenza

                            DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
                            DockSite9.GetDocumentUIManager().Dock(DotNetBarManager1.Bars(CInt(varsrc) - 1))
                            bx1 = DotNetBarManager1.Bars(CInt(varsrc) - 1)
                        Else

                            Dim found As Boolean = False

                            ' Looks for the nearest later sibling slot that holds a bar, i.e. one
                            ' with a higher order than this nested container. The new bar goes
                            ' above that bar for a vertical parent, or to its left for a
                            ' horizontal one.
                            For x1 = barGroupIndex + 1 To myFirstBarGroup.Length - 1

                                If Not (myFirstBarGroup(x1) Is Nothing) Then
                                    bx1 = myFirstBarGroup(x1)


                                    DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
                                    If orientation1 = eOrientation.Vertical Then

                                        DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Top)

                                    Else
                                        DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Left)
                                    End If

                                    bx1 = DotNetBarManager1.Bars(CInt(varsrc) - 1)
                                    found = True
                                    Exit For
                                End If

                            Next

                            If Not found Then
                                ' Otherwise the nearest earlier sibling is used, with the new bar
                                ' going below it or to its right.
                                For x1 = barGroupIndex - 1 To 0 Step -1
                                    If Not (myFirstBarGroup(x1) Is Nothing) Then
                                        bx1 = myFirstBarGroup(x1)

                                        DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
                                        If orientation1 = eOrientation.Vertical Then
                                            DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Bottom)
                                        Else
                                            DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Right)
                                        End If

                                        bx1 = DotNetBarManager1.Bars(CInt(varsrc) - 1)
                                        Exit For
                                    End If
                                Next
                            End If



                            ' No sibling bar exists anywhere in the group, so the bar is docked on
                            ' its own.
                            If bx1 Is Nothing Then
                                SuperDebugPrint("!")
                                DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
                                DockSite9.GetDocumentUIManager().Dock(DotNetBarManager1.Bars(CInt(varsrc) - 1))
                                bx1 = DotNetBarManager1.Bars(CInt(varsrc) - 1)
                            End If
                        End If
                    Else

                        DockSite9.Font = New Font(DockSite9.Font.FontFamily, FontModule.GetCustomFontSize(DisplayState.ScaleFactor))
                        ' Later bars of this frame go below or to the right of the previously
                        ' docked bar, following this frame's orientation; three bars in a vertical
                        ' frame end up stacked top to bottom.
                        If orientation2 = eOrientation.Vertical Then

                            DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Bottom)
                        Else
                            DockSite9.GetDocumentUIManager().Dock(bx1, DotNetBarManager1.Bars(CInt(varsrc) - 1), eDockSide.Right)
                        End If
                        bx1 = DotNetBarManager1.Bars(CInt(varsrc) - 1)

                    End If

                    ' applico width
                    If barheight > 0 And barwidth > 0 Then
                        ' The size is applied only when both the width and the height read from
                        ' the barcontainer are positive.
                        DotNetBarManager1.Bars(CInt(varsrc) - 1).Height = barheight
                        DotNetBarManager1.Bars(CInt(varsrc) - 1).Width = barwidth
                    End If
                End If

            ElseIf b(i).Trim.StartsWith("</dockcontainer>") Then
                If container = 0 Then Exit For
                container -= 1

            End If
        Next


        ' Second pass over the same lines, run only after every direct bar has been stored in
        ' barname. Each recursive call returns with i on that container's closing tag, so only
        ' direct child containers are visited, and the loop stops at this frame's closing tag.
        For i = nextLoopLine To UBound(b)


            If b(i).Trim.StartsWith("<dockcontainer") Then
                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " order=" & Virgolette(),
                                                Virgolette(),
                                                value,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)

                bargroupn = CInt(Val(value))
                ' A new slot for a container is filled with Nothing, so the slot exists while the
                ' sibling searches in the recursion skip it.
                If barname.Length - 1 < bargroupn Then
                    ReDim Preserve barname(bargroupn)
                    barname(bargroupn) = Nothing
                End If

                ' The recursion receives this frame's orientation as orientation1, which decides
                ' which side its first bar takes next to a sibling.
                orientation1 = orientation2
                Dim childOrientation As eOrientation = eOrientation.Horizontal
                EstrapolaStringaFraDelimitatori(1,
                                                b(i).Trim,
                                                " orientation=" & Virgolette(),
                                                Virgolette(),
                                                value,
                                                Outlen,
                                                OutPos,
                                                StringComparison.OrdinalIgnoreCase)

                If value = "1" Then
                    ' in basso
                    childOrientation = eOrientation.Vertical
                Else
                    ' a destra
                    childOrientation = eOrientation.Horizontal
                End If

                TestOrder(b, i, orientation1, childOrientation, barname, bargroupn)

            ElseIf b(i).Trim.StartsWith("</dockcontainer>") Then

                Exit For
            End If


        Next

        x = i

    End Sub

    ''' <summary>
    ''' Writes the manager's current layout to the given file.
    ''' </summary>
    Public Sub CustomSaveLayout(myxmlfile As String)
        DotNetBarManager1.SaveLayout(myxmlfile)
    End Sub


    ''' <summary>
    ''' Loads a layout file into the manager, then recalculates and repaints DockSite9 so the loaded
    ''' arrangement is shown.
    ''' </summary>
    Public Sub CustomLoadLayout(myxmlfile As String)

        DotNetBarManager1.LoadLayout(myxmlfile)
        DockSite9.RecalcLayout()
        DockSite9.Refresh()


    End Sub

    ''' <summary>
    ''' Both back colours start as the same light blue, and tabname is kept in PageKey.
    ''' </summary>
    Public Sub New(tabname As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myBackColor2 = Color.FromArgb(141, 171, 229)
        myBackColor = Color.FromArgb(141, 171, 229)
        PageKey = tabname

    End Sub
    ''' <summary>
    ''' Key of this page, set from the constructor's tabname.
    ''' </summary>
    Public PageKey As String

End Class
End Namespace
