''' <summary>
''' An object chosen in the calibration window's tree (a double-click or Enter: CalibrationGridModule.OnCalibrationTreeSelectionChanged)
''' opens its value editor; the value typed there goes into the table.
''' </summary>
Public Class TreeEditTests

    <Fact>
    Public Sub ObjectChosenInTheTreeIsEditedThere()
        Using window As New EngineWindow({&H20, &H3, 90, 0, 125, 0})
            Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
            Dim idle = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), 1)
            Assert.NotNull(idle)
            tree.SelectedNode = idle

            DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                   Sub(c)
                                       c.Text = "1100"
                                       DialogDriver.Press("_comandi_0")
                                   End Sub)
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)

            ' 1100 = 0x044C, low byte first.
            Assert.Equal(New Byte() {&H4C, &H4}, window.Calibration.Calibration_0based_Array.Take(2).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub NegativeValueOfASignedObjectIsReadForTheFormulas()
        ' IDLE_SPEED held as a signed word, -1 (FF FF): the values the formulas use are read from the table as the
        ' editor does after an edit (ReadCalibrationValues), the window's device store set as its load sets it.
        Using window As New EngineWindow({&HFF, &HFF, 90, 0, 225, 0})
            window.Calibration.CalibJalvaNoObj = App.Data.StartupModule.DeviceXmlStore
            window.Calibration.OGGETTI_ARRAY(window.Calibration.FactoryNameDictionary("IDLE_SPEED")).Signed = True
            Assert.False(CalibrationGrid2.CalibrationGridModule.ReadCalibrationValues(0))
        End Using
    End Sub
End Class
