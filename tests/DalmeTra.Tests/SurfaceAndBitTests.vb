Imports Nevron.Chart
Imports Nevron.GraphicsCore

''' <summary>
''' The map seen as a 3D surface (the grid's BUTTON14) and edited on it; a bit field of the table edited through its
''' value editor (the tree's value cell, CalibrationGridModule's bit editor).
''' </summary>
Public Class SurfaceAndBitTests

    ' The single values, FUEL_MAP, IDLE_CURVE, then SPARK_MAP: rpm 10 20 30, load 20 40 60, the cells 1..9 by load row.
    Private Shared ReadOnly Table As Byte() = {&H84, &H3, 90, 0, 225, 0, 10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9, 10, 20, 30, 20, 40, 60, 1, 2, 3, 4, 5, 6, 7, 8, 9}

    Private Shared Sub Raise(control As Control, name As String, args As EventArgs)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {args})
    End Sub

    <Fact>
    Public Sub PointPickedOnTheSurfaceIsRaisedInTheMap()
        Using window As New EngineWindow(Table)
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary("SPARK_MAP"))
            CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
            BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON14")
            Dim chart3d = editor.Chart3d
            chart3d.Size = New Drawing.Size(400, 300)
            chart3d.DrawToBitmap(New Drawing.Bitmap(400, 300), New Drawing.Rectangle(0, 0, 400, 300))

            ' The surface holds the map as the grid shows it.
            Dim c = chart3d.Charts(0)
            Dim surface = CType(c.Series(0), NGridSurfaceSeries)
            Assert.Equal({10.0, 20.0, 30.0}, surface.XValues)
            Assert.Equal({20.0, 40.0, 60.0}, surface.ZValues)
            Assert.Equal(6.0, surface.Data.GetValue(2, 1))

            ' A click near the point rpm 30 / load 40 picks its cell; "+" on the chart raises it by one step.
            Dim at As New NPointF
            Call New NModel3DToViewTransformation(chart3d.View.Context, c.Projection).Transform(New NVector3DF With {
                .X = c.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, 30), .Y = c.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, 6),
                .Z = c.Axis(StandardAxis.Depth).TransformScaleToModel(False, 40)}, at)
            Raise(chart3d, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(at.X) - 3, CInt(at.Y) + 3, 0))
            editor.CreaEventiPerKeyPreview()
            Raise(chart3d, "OnKeyDown", New KeyEventArgs(Keys.Add))
            Assert.Equal(New Byte() {4, 5, 7}, window.Calibration.Calibration_0based_Array.Skip(32).Take(3).ToArray())
            Assert.Equal(7.0, CType(chart3d.Charts(0).Series(0), NGridSurfaceSeries).Data.GetValue(2, 1))
        End Using
    End Sub

    ''' <summary>A point picked on SPARK_MAP's surface, then FUEL_MAP opened in the 3D view: a click on its plot off the surface leaves its cell.</summary>
    <Fact>
    Public Sub ClickOffTheSurfaceOfTheNextMapKeepsItsCell()
        Using window As New EngineWindow(Table)
            window.Calibration.FormLoaded = True
            Dim editor = App.State.ApplicationState.CalibrationEditors(0)
            Dim tree = editor.ElencoGruppiEOggettiTreeDEV
            Dim chart3d = editor.Chart3d
            chart3d.Size = New Drawing.Size(400, 300)
            Dim at As New NPointF
            Dim bp2, bp1 As Integer
            For Each map In {"SPARK_MAP", "FUEL_MAP"}
                tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), window.Calibration.FactoryNameDictionary(map))
                CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
                If Not CalibrationGrid2.CalibrationGridModule.Is3dVisualization(0) Then BpGridLayout.CalibrationCommands.HandleToolbarButton(0, "BUTTON14")
                chart3d.DrawToBitmap(New Drawing.Bitmap(400, 300), New Drawing.Rectangle(0, 0, 400, 300))
                Dim c = chart3d.Charts(0)
                ' SPARK_MAP: near rpm 30 / load 40 (its cell 2, 3); FUEL_MAP: the plot's top left corner, off the surface.
                Call New NModel3DToViewTransformation(chart3d.View.Context, c.Projection).Transform(New NVector3DF With {
                    .X = c.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, 30), .Y = c.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, 6),
                    .Z = c.Axis(StandardAxis.Depth).TransformScaleToModel(False, 40)}, at)
                If map = "FUEL_MAP" Then at.X = c.PlotBounds.Left + 5 : at.Y = c.PlotBounds.Top - 1
                Raise(chart3d, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(at.X) - 3, CInt(at.Y) + 3, 0))
            Next
            editor.Grid_Filter.GetCurrentCellBPsIndexes(bp2, bp1)
            Assert.Equal({1, 1}, {bp2, bp1})
        End Using
    End Sub

    ''' <summary>
    ''' FAN_MODE of data/ENGINE.XML's setup descriptor S: a bit field of 3 bits from bit 2 of byte 4 (edit limits 0..5), edited from the tree with
    ''' the typed text; returns the table's byte 4 (its other bits set) and the field read back from the table.
    ''' </summary>
    Private Shared Function EditBits(typed As String, ByRef readBack As Double, ByRef refused As Boolean) As Byte
        EngineWindow.Descriptor = "S"
        Try
            Using window As New EngineWindow({&H84, &H3, 90, 0, &H83})
                Dim tree = App.State.ApplicationState.CalibrationEditors(0).ElencoGruppiEOggettiTreeDEV
                Dim index = window.Calibration.FactoryNameDictionary("FAN_MODE")
                ' A toast an earlier test left open (they close after a while) is not this edit's.
                For Each t In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Controls.OfType(Of Label)().Any(Function(l) l.Text.Contains("is outside the range"))).ToArray()
                    t.Close()
                Next
                tree.SelectedNode = CalibrationGrid2.CalibrationGridModule.FindLeafNodeByCode(0, tree.Nodes(0), index)
                DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                                       Sub(c)
                                           c.Text = typed
                                           DialogDriver.Press("_comandi_0")
                                       End Sub)
                CalibrationGrid2.CalibrationGridModule.OnCalibrationTreeSelectionChanged(0, True, True)
                ' The editor's message (157, out of the limits) shows as a toast.
                Dim toasts = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Controls.OfType(Of Label)().Any(Function(l) l.Text.Contains("is outside the range"))).ToArray()
                refused = toasts.Length > 0
                For Each t In toasts
                    t.Close()
                Next
                Dim field = window.Calibration.OGGETTI_ARRAY(index)
                Dim raw(3) As Byte
                window.Calibration.Leggi_1_valore_per_oggetto(False, field, raw, "ENGINE", window.Calibration.BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, True)
                readBack = field.riga(2).Scaling.Bintoing_edit_bit(raw(0), field.lunghezza_in_bytes.QBit, field.Signed)
                Return window.Calibration.Calibration_0based_Array(4)
            End Using
        Finally
            EngineWindow.Descriptor = "T"
        End Try
    End Function

    <Fact>
    Public Sub BitFieldEditedInTheTreeIsWrittenBetweenTheOtherBitsAndReadBack()
        Dim readBack As Double, refused As Boolean
        ' 3 in bits 2..4 of 1000 0011.
        Assert.Equal(&H8F, EditBits("3", readBack, refused))
        Assert.Equal(3.0, readBack)
        Assert.False(refused)
    End Sub

    <Fact>
    Public Sub ObjectInTheByteAfterABitFieldIsKept()
        EngineWindow.Descriptor = "S"
        Try
            ' FAN_DELAY (byte 5) follows FAN_MODE's 3 bits of byte 4: the descriptor keeps it, its tree cell shows its byte.
            Using window As New EngineWindow({&H84, &H3, 90, 0, &H83, 42})
                Assert.Equal("42", CalibrationGrid2.CalibrationGridModule.GetObjectTypeLabel(0, window.Calibration.FactoryNameDictionary("FAN_DELAY")))
            End Using
        Finally
            EngineWindow.Descriptor = "T"
        End Try
    End Sub

    <Fact>
    Public Sub BitValueAboveItsLimitIsRefusedWithTheMessageAndSetToTheLimit()
        Dim readBack As Double, refused As Boolean
        Assert.Equal(&H97, EditBits("7", readBack, refused))
        Assert.Equal(5.0, readBack)
        Assert.True(refused)
    End Sub
End Class
