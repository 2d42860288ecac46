Imports AppState
Imports ZenmeRix

<Collection("Displays")>
Public Class PageRenameTests

    <Fact>
    Public Sub PageRenamedToAnotherPagesNameKeepsItsOwnName()
        Dim selected = MainModule.PageTabStrip.SelectedTab
        DisplaySession.AnswerInputBox("PAGE3")
        MainModule.OpenNewPage(Nothing, EventArgs.Empty)
        Dim page = MainModule.PageTabStrip.Tabs("PAGE3")
        ' renamed to the first page's name: two tabs would share it, so the name stays
        DisplaySession.AnswerInputBox("PAGE1")
        MainModule.OnTabDoubleClick(page, EventArgs.Empty)
        Assert.Equal("PAGE3", page.Name)
        Assert.Equal(1, MainModule.PageTabStrip.Tabs.Cast(Of DevComponents.DotNetBar.BaseItem).Count(Function(t) t.Name = "PAGE1"))
        MainModule.PageTabStrip.Tabs.Remove(page)
        MainModule.PageTabStrip.SelectedTab = selected
    End Sub
End Class

<Collection("Displays")>
Public Class PageTests

    <Fact>
    Public Sub PageAddedRenamedAndClosedTakesItsWindowsAlong()
        ' "New page": named in the input box, selected
        DisplaySession.AnswerInputBox("PAGE2")
        MainModule.OpenNewPage(Nothing, EventArgs.Empty)
        Dim page = MainModule.PageTabStrip.Tabs("PAGE2")
        Assert.Same(page, MainModule.PageTabStrip.SelectedTab)
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("ONPAGE2"))
        Assert.Equal("PAGE2", DisplayState.DisplayForms(w).Subtitle)
        ' a double click on the tab renames it, and its windows go with it
        DisplaySession.AnswerInputBox("RENAMED")
        MainModule.OnTabDoubleClick(page, EventArgs.Empty)
        Assert.Equal("RENAMED", page.Text)
        Assert.Equal("RENAMED", DisplayState.DisplayForms(w).Subtitle)
        ' the tab closed: its windows close
        MainModule.PageTabStrip.Tabs.Remove(page)
        Assert.False(MainModule.PageTabStrip.Tabs.Contains("RENAMED"))
        Assert.False(DisplayState.FormStates(w).Loaded)
    End Sub

    <Fact>
    Public Sub DisplayOpenedWithNoPageAsksForTheFirstPage()
        ' as at a fresh start: no page selected; the display list's file asks for a page first
        Dim selected = MainModule.PageTabStrip.SelectedTab
        MainModule.PageTabStrip.SelectedTab = Nothing
        DisplaySession.AnswerInputBox("FIRST")
        Dim w = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("FIRSTPAGE"))
        Assert.Equal("FIRST", DisplayState.DisplayForms(w).Subtitle)
        ' no page named: nothing opens
        MainModule.PageTabStrip.SelectedTab = Nothing
        DisplaySession.AnswerInputBox("")
        Assert.Equal(-1, CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("NOPAGE")))
        MainModule.PageTabStrip.Tabs.Remove(MainModule.PageTabStrip.Tabs("FIRST"))
        MainModule.PageTabStrip.SelectedTab = selected
    End Sub

    <Fact>
    Public Sub PageNameWithAForbiddenCharacterIsAskedAgain()
        Dim before = MainModule.PageTabStrip.Tabs.Count
        ' asked again after "A/B"; cancelled with an empty name
        Dim asked = 0
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo" AndAlso c.Visible,
                               Sub(c)
                                   DialogDriver.WhenShown(Function(x) TypeOf x Is TextBox AndAlso x.Name = "Testo" AndAlso x.Visible AndAlso x.Text = "",
                                                          Sub(x)
                                                              asked += 1
                                                              DisplaySession.AnswerInputBox("")
                                                          End Sub)
                                   c.Text = "A/B"
                                   DialogDriver.AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_comandi_0").PerformClick()
                               End Sub)
        MainModule.OpenNewPage(Nothing, EventArgs.Empty)
        Assert.Equal(1, asked)
        Assert.Equal(before, MainModule.PageTabStrip.Tabs.Count)
    End Sub

    <Fact>
    Public Sub WindowsAreArrangedFromTheWindowMenu()
        MainModule.PageTabStrip.SelectedTab = MainModule.PageTabStrip.Tabs("PAGE1")
        ' two displays the files place at the same spot
        Dim wa = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("ARRANGE1"))
        Dim wb = CalibrationOptions.ActiveTabTracker.OpenDisplayFile(DisplaySession.WriteEmptyDisplay("ARRANGE2"))
        Dim a = CType(DisplayState.DisplayForms(wa).ChildForm, Form)
        Dim b = CType(DisplayState.DisplayForms(wb).ChildForm, Form)
        DisplaySession.Pump(500)
        Assert.Equal(a.Location, b.Location)
        ' "Tile vertically": side by side in the main window
        Global.My.MyProject.Forms.frmMDI.VerticalToolStripMenuItem.PerformClick()
        DisplaySession.Pump(500)
        Assert.NotEqual(a.Left, b.Left)
        a.Close()
        b.Close()
    End Sub
End Class
