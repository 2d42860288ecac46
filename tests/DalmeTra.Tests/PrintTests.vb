''' <summary>
''' The window's File > Print (CalibrationReportWriter.ShowPrintDialog): the print window writes the text report of the
''' calibration (output "data", the .PRT file) and the XML report turned into HTML by the installed XSLT.
''' </summary>
Public Class PrintTests

    <Fact>
    Public Sub TextReportAndXmlReportHoldTheValues()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim prt = IO.Path.Combine(window.Data, "REPORT.PRT")
            Dim xml = IO.Path.Combine(window.Data, "DEFAULT.XML")
            ' The print window keeps its folders and files in the profile's settings (here in the window's data folder).
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            For Each output In {"_Option1_1", "_Option1_2"}
                DialogDriver.WhenShown(Function(c) c.Name = "PrintData",
                                       Sub(c)
                                           Dim form = c.FindForm()
                                           CType(DialogDriver.AllControls(form).First(Function(o) o.Name = output), RadioButton).Checked = True
                                           DialogDriver.AllControls(form).First(Function(o) o.Name = "nome_file_testo").Text = prt
                                           ' The XML report asks whether to open the page it made.
                                           DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.Text = "No", Sub(b) CType(b, Button).PerformClick())
                                           CType(c, Button).PerformClick()
                                           form.Close()
                                       End Sub)
                CalibrationExport.CalibrationReportWriter.ShowPrintDialog(0, "")
            Next
            Assert.Matches("_ +900\r?\n_+ +90\r?\n", IO.File.ReadAllText(prt))
            Assert.Contains("<Var_Value>900</Var_Value>", IO.File.ReadAllText(xml))
            ' The page the XSLT made of it (the newest in the temporary folder).
            Dim page = New IO.DirectoryInfo(IO.Path.GetTempPath()).GetFiles("*.HTML").OrderBy(Function(f) f.LastWriteTimeUtc).Last()
            Assert.Matches("<td>500</td>\s*<td>900</td>\s*<td>1500</td>", IO.File.ReadAllText(page.FullName))
        End Using
    End Sub
    ''' <summary>IDLE_CURVE as a curve on FUEL_MAP's axis (type 67): both reports take its values from its own bytes (7, 8, 9).</summary>
    <Fact>
    Public Sub ReportsReadACurveOnASharedAxisFromItsOwnBytes()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            With window.Calibration.OGGETTI_ARRAY(window.Calibration.FactoryNameDictionary("IDLE_CURVE"))
                .tipo = 67
                .ArrayConAssiCondivisi = True
                .Bp1SharedAxes_Index = window.Calibration.FactoryNameDictionary("FUEL_MAP")
            End With
            Dim prt = IO.Path.Combine(window.Data, "REPORT.PRT")
            App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
            For Each output In {"_Option1_1", "_Option1_2"}
                DialogDriver.WhenShown(Function(c) c.Name = "PrintData",
                                       Sub(c)
                                           Dim form = c.FindForm()
                                           CType(DialogDriver.AllControls(form).First(Function(o) o.Name = output), RadioButton).Checked = True
                                           DialogDriver.AllControls(form).First(Function(o) o.Name = "nome_file_testo").Text = prt
                                           DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.Text = "No", Sub(b) CType(b, Button).PerformClick())
                                           CType(c, Button).PerformClick()
                                           form.Close()
                                       End Sub)
                CalibrationExport.CalibrationReportWriter.ShowPrintDialog(0, "")
            Next
            Assert.Matches(" 10 +\S* *7 .*\r?\n 20 +\S* *8 .*\r?\n 30 +\S* *9 ", IO.File.ReadAllText(prt))
            Assert.Contains("<Values>7; 8; 9</Values>", IO.File.ReadAllText(IO.Path.Combine(window.Data, "DEFAULT.XML")))
        End Using
    End Sub
    ''' <summary>With an object chosen in the tree the print window offers the object's group (MAX_LOAD, object 2, is in group 1).</summary>
    <Fact>
    Public Sub PrintWindowOffersTheChosenObjectsGroup()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("MAX_LOAD"))
            Dim offered = ""
            DialogDriver.WhenShown(Function(c) c.Name = "gruppi",
                                   Sub(c)
                                       offered = CType(c, ComboBox).SelectedItem?.ToString()
                                       c.FindForm().Close()
                                   End Sub)
            CalibrationExport.CalibrationReportWriter.ShowPrintDialog(0, "")
            Assert.Equal("Engine", offered)
        End Using
    End Sub
    <Fact>
    Public Sub TextReportPrintsABitFieldOnItsOwnLine()
        EngineWindow.Descriptor = "S"
        Try
            ' FAN_MODE of the setup descriptor: 3 in bits 2..4 of byte 4, printed after MAX_LOAD 90.
            Using window As New EngineWindow({&H84, &H3, 90, 0, &H8F, 0})
                Dim prt = IO.Path.Combine(window.Data, "REPORT.PRT")
                App.Data.StartupModule.DeviceXmlStore.DisableSettingWriteProperty = False
                DialogDriver.WhenShown(Function(c) c.Name = "PrintData",
                                       Sub(c)
                                           Dim form = c.FindForm()
                                           CType(DialogDriver.AllControls(form).First(Function(o) o.Name = "_Option1_1"), RadioButton).Checked = True
                                           DialogDriver.AllControls(form).First(Function(o) o.Name = "nome_file_testo").Text = prt
                                           DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.Text = "No", Sub(b) CType(b, Button).PerformClick())
                                           CType(c, Button).PerformClick()
                                           form.Close()
                                       End Sub)
                CalibrationExport.CalibrationReportWriter.ShowPrintDialog(0, "")
                Assert.Matches("_ +90\r?\n[^\r\n]*_ +3\r?\n", IO.File.ReadAllText(prt))
            End Using
        Finally
            EngineWindow.Descriptor = "T"
        End Try
    End Sub
End Class
