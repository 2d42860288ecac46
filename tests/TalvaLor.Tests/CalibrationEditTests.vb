' Tests CalibrationModifier editing a 2 x 3 map of 2-byte values. The helpers turn 11 UShort
' entries into 22 bytes and lay them into a grid (row 0 BP1, column 0 BP2, then the cells). They
' copy the shown values to the defaults and load the modifier through InizializzaDati. Edit then
' drives Grid_key_filter with a cell selection, an edit mode and typed text. The tests cover a
' full write and read back through a loopback ECU session, breakpoint, limit and undo rules,
' interpolation through the dialog, and formula limits in Calibration.
Imports GallaNor
Imports GallaNor.EvneZa
Imports Microsoft.Win32
Imports TalvaLor
Imports VallaLin

''' <summary>
''' The calibration editing engine (CalibrationModifier) the grids share, on a 2 x 3 map of 2-byte
''' values stored as the grids lay it out: BP1 (3 entries), BP2 (2 entries), then the values row by row.
''' </summary>
Public Class CalibrationEditTests
    Private Const Device As String = "TESTECU"
    ''' <summary>
    ''' ECU address where the table is written and read back.
    ''' </summary>
    Private Const TableAddress As ULong = &H4000UL

    ' BP1 10, 20, 40; BP2 100, 200; values 1..6.
    Private Shared ReadOnly Entries As UShort() = {10, 20, 40, 100, 200, 1, 2, 3, 4, 5, 6}

    Private Shared Function TableBytes() As Byte()
        ' Each UShort becomes 2 bytes in BitConverter's order, so entry k sits at offset 2k and
        ' the table is 22 bytes long.
        Return Entries.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    ' The grid content as the grids fill it from the table bytes: row 0 BP1, column 0 BP2, defaults
    ' equal to what is shown.
    Private Shared Function GridFrom(table As Byte()) As ContenutoArray
        Dim content As New ContenutoArray(0)
        Dim rows, cols As Integer
        content.Dimensioni_vettore_visualizzato(2, 3, rows, cols)
        ' entry(i) reads the 2 bytes at offset 2i; for example, entry(5) is the first value, 1.
        Dim entry = Function(i As Integer) CInt(BitConverter.ToUInt16(table, 2 * i))
        For c = 1 To 3 : content.Vettore_visualizzato(0, 0, c) = entry(c - 1) : Next
        ' BP2 holds entries 3 and 4, so row r takes entry(2 + r): row 1 gets 100.
        For r = 1 To 2 : content.Vettore_visualizzato(0, r, 0) = entry(2 + r) : Next
        For r = 1 To 2
            For c = 1 To 3
                ' Cell (r, c) takes entry 5 + (r - 1) * 3 + (c - 1); for example, (2, 3) is entry
                ' 10, value 6.
                content.Vettore_visualizzato(0, r, c) = entry(5 + (r - 1) * 3 + c - 1)
            Next
        Next
        For r = 0 To 2
            For c = 0 To 3
                ' With the defaults equal to the shown values the modifier starts unchanged, and
                ' an undo returns to these values.
                content.Vettore_default(0, r, c) = content.Vettore_visualizzato(0, r, c)
            Next
        Next
        Return content
    End Function

    Private Shared Function Map() As OggettoDescrittoreClass
        ' Three BP1 and two BP2 entries of 2 bytes each; 50 is the base step the + mode uses.
        Return New OggettoDescrittoreClass With {.Bp1Count = 3, .Bp2Count = 2, .BytesSingolaVar = 2, .tipondim = 2, .IncrementoIngBase = 50}
    End Function

    Private Shared Function Load(modifier As CalibrationModifier, comm As SyneBex, content As ContenutoArray, table As Byte(), Optional stepSelector As Integer = 0, Optional acceleration As Integer = 1, Optional menu As DataSet = Nothing) As CalibrationInfoType
        Dim info As New CalibrationInfoType With {.Devicename = Device, .DD_PageSize = 8, .TabelType = 1}
        info.IndirizzoAssolutoInizioTabSelezionata.SetAddress(TableAddress)
        Dim changes As ModifiedByteInfo() = {}
        Dim modified As Boolean
        ' The modifier works on this grid and byte table: later edits show up in both, as the
        ' tests read them after Grid_key_filter.
        modifier.InizializzaDati(0, info, changes, comm, Nothing, Nothing, Map(), menu, menu, "L1", 0, content, table, modified, True,
                                 stepSelector, acceleration, 1, 1, 2, 3, False, 0, Nothing)
        Return info
    End Function

    Private Shared Function Edit(modifier As CalibrationModifier, mode As Integer, cells As (Integer, Integer)(), Optional typed As String = "",
                                 Optional bpEditing As Boolean = False, Optional max As Double = 1000, Optional bp1 As Double() = Nothing) As Boolean
        ' Item1 is the row, taken as the BP2 index; Item2 is the column, taken as the BP1 index.
        ' Row 0 addresses the BP1 axis.
        Dim selection = cells.Select(Function(c) New GridBPsIndexes With {.Bp2Index_Base1 = c.Item1, .Bp1Index_Base1 = c.Item2}).ToList()
        ' One text box serves as all three inputs and carries the typed text.
        Dim box As New ToolStripTextBox With {.Text = typed}
        Dim rc1, rc2 As Double
        ' The first selected cell is also passed as the current cell, with max as the upper limit
        ' and the BP1 values for interpolation.
        Return modifier.Grid_key_filter(Nothing, bpEditing, mode, cells(0).Item1, cells(0).Item2, New ScaleConverter, 0, max, "", "0", "", selection,
                                        rc1, rc2, "", "", "", If(bp1, {}), "", "", "", {}, box, box, box)
    End Function

    Private Shared Function Connect() As SyneBex
        ' The communication module takes its address from this registry value; here it is the
        ' loopback address.
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("TalvaLor.Tests"))
        ' Registers a map for the test device name: CAN line at 500, with the LSBMSB flag set.
        comm.DevIDVAR(Device) = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN", .LSBMSB = True}
        Return comm
    End Function

    <Fact>
    Public Sub CalibrationReadEditedWrittenAndReadBackFromTheEcu()
        Dim comm = Connect()
        comm.WriteCAN_XBasedBuffer(Device, TableAddress, TableBytes(), 0, 22)
        Dim table() As Byte = {}
        ' The download returns 1 on success and fills table with the 22 bytes just written.
        Assert.Equal(1S, comm.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(False, Device, TableAddress, 22, table))

        Dim modifier As New CalibrationModifier(Nothing, Nothing, "TalvaLor.Tests", 2)
        Dim content = GridFrom(table)
        Load(modifier, comm, content, table)
        ' +7 typed as the absolute correction, on cells (1,2) and (2,3).
        Assert.True(Edit(modifier, 2, {(1, 2), (2, 3)}, "7"))
        Assert.False(modifier.Vettore_immutato())
        ' Writes only the changed parts; afterwards the vector counts as unchanged again.
        Assert.True(modifier.SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(Nothing, False))
        Assert.True(modifier.Vettore_immutato())

        Dim back() As Byte = {}
        Assert.Equal(1S, comm.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(False, Device, TableAddress, 22, back))
        Dim expected = TableBytes()
        ' Cell (1, 2) is entry 6, at byte 12: 2 + 7 = 9. Cell (2, 3) is entry 10, at byte 20: 6 +
        ' 7 = 13. The high bytes stay 0.
        expected(12) = 2 + 7
        expected(20) = 6 + 7
        Assert.Equal(expected, back)
        Dim changes As ModifiedByteInfo() = Nothing, modified As Boolean
        ' Returns the edited table and one change per byte, with its offset, old value and new
        ' value.
        modifier.RecuperaDatiModificati(content, table, modified, changes)
        Assert.True(modified)
        Assert.Equal(expected, table)
        Assert.Equal({(12, 2, 9), (20, 6, 13)}, changes.Select(Function(m) (m.offset, CInt(m.valueBefore), CInt(m.valueAfter))).ToArray())
        comm.LiberaClientEChiudiServer()
    End Sub

    <Fact>
    Public Sub GridEditsFollowBreakpointsLimitsAndUndo()
        Dim modifier As New CalibrationModifier(Nothing, Nothing, "TalvaLor.Tests", 2)
        Dim table = TableBytes()
        Dim content = GridFrom(table)
        ' Acceleration 4 multiplies the base step of the + edit below.
        Load(modifier, Nothing, content, table, acceleration:=4)

        ' Linear between the row's ends (1 and 3) by the BP1 values 10, 20, 40: the middle becomes 1 + 2/3.
        content.Vettore_visualizzato(0, 1, 3) = 301
        Assert.True(Edit(modifier, 8, {(1, 1), (1, 2), (1, 3)}, bp1:={10, 20, 40}))
        ' With (1, 3) at 301 the middle cell is 1 + (301 - 1) * (20 - 10) / (40 - 10) = 101.
        Assert.Equal(101, content.Vettore_visualizzato(0, 1, 2))
        ' + by the base step (50) times the key acceleration (4), held at the maximum.
        Assert.True(Edit(modifier, 5, {(2, 1)}, max:=150))
        ' 4 + 50 * 4 = 204, above the maximum of 150, so the cell stops at 150.
        Assert.Equal(150, content.Vettore_visualizzato(0, 2, 1))
        ' Axis cells change only while the breakpoints are being edited.
        Assert.False(Edit(modifier, 4, {(0, 2)}, "25"))
        Assert.True(Edit(modifier, 4, {(0, 2)}, "25", bpEditing:=True))
        ' Column 2 of BP1 is entry 1, bytes 2 and 3, which now hold 25 instead of 20.
        Assert.Equal(25, BitConverter.ToUInt16(table, 2))

        modifier.Annulla_modifiche_ARRAY()
        Assert.True(modifier.Vettore_immutato())
        Dim changes As ModifiedByteInfo() = Nothing, modified As Boolean
        modifier.RecuperaDatiModificati(content, table, modified, changes)
        ' Cell (1,3) was set outside the editor, so its default (3) is what the undo writes.
        Dim expected = TableBytes()
        ' The undo restores every default, including BP1's 20 and cell (1, 3)'s 3.
        Assert.Equal(expected, table)
        Assert.All(changes, Sub(m) Assert.Equal(m.valueBefore, expected(m.offset)))
    End Sub

    <Fact>
    Public Sub InterpolationAskedInTheDialogFillsTheRow()
        Dim modifier As New CalibrationModifier(Nothing, Nothing, "TalvaLor.Tests", 2)
        Dim table = TableBytes()
        Dim content = GridFrom(table)
        ' The menu passed to the modifier holds the texts of the interpolation dialog.
        Load(modifier, Nothing, content, table, menu:=DialogDriver.Menu("frmInterpInputBox", {"Prompt", "", "", ""}))
        ' The dialog offers the corner values 1 and 3; the second becomes 31, and the row follows the
        ' BP1 values 10, 20, 40.
        DialogDriver.WhenShown(Function(c) c.Name = "TestoRC2", Sub(c)
                                                                c.Text = "31"
                                                                CType(DialogDriver.AllControls(c.FindForm()).First(Function(b) b.Name = "_comandi_0"), Button).PerformClick()
                                                            End Sub)
        Assert.True(Edit(modifier, 1, {(1, 1), (1, 2), (1, 3)}, bp1:={10, 20, 40}))
        ' The middle cell is 1 + (31 - 1) * (20 - 10) / (40 - 10) = 11.
        Assert.Equal({1, 11, 31}, {1, 2, 3}.Select(Function(c) content.Vettore_visualizzato(0, 1, c)).ToArray())
    End Sub

    <Fact>
    Public Sub LimitFormulaNamingAnUnknownVariableIsRefused()
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Dim calibration As New Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        Dim value As New OggettoDescrittoreClassFromDatabase With {.tipo = 1, .BytesSingolaVar = 2}
        ' Row 2 has no correlated index (-1) and a formula that names GAIN.
        value.riga(2).indice_correlato = -1
        value.riga(2).dtbFormula = "{GAIN} * #B"
        calibration.OGGETTI_ARRAY = {Nothing, value}
        ' The descriptor holds no variable GAIN: the conversion is refused, and returns.
        Dim conversion = Threading.Tasks.Task.Run(Function() calibration.Calcola_conv_da_padre(0, 1, 2, New Dictionary(Of String, CalibrationValueStructureAndContent)))
        Assert.True(conversion.Wait(TimeSpan.FromSeconds(20)))
        Assert.False(conversion.Result)
    End Sub

    <Fact>
    Public Sub LimitFormulaTakesANegativeFractionalVariable()
        ' GAIN is -1.5, so LIMIT, of {GAIN} * #B, runs from -1.5 * 255 to 0 over its 255 raw steps.
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim calibration As New Calibration(1, ECTCommunicationModule.GetIps(False)(0).ECTCommObj, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        ' GAIN's raw byte &HFD is -3 as a signed byte, which is -1.5 at scale 0.5; LIMIT's raw
        ' byte is 0.
        calibration.Calibration_0based_Array = {&HFD, 0}
        ' Reads the descriptor of type "T" from FormulaDescriptor.Device.
        Assert.True(calibration.Leggi_descrittore_dtb(False, True, Nothing, "All", FormulaDescriptor.Device(), "T", 0, True))
        Dim limit = calibration.OGGETTI_ARRAY(2).riga(2).Scaling
        Assert.Equal({-382.5, 0.0}, {limit.BintoingDouble_X(0, 1, False), limit.BintoingDouble_X(255, 1, False)})
    End Sub
End Class
