' Round-trips an EFITBaseNET database through a file. Create loads the built-in database, names
' the file, and adds tables with a Section field. The tests then fill records, save, and load a
' new instance to check what survived. Reads and writes through db(field) go to the record the
' pointer names, in the table last made active. So the order of SetActiveTable, PointerOut and the
' access matters. One test runs ELVENODtbUpdater on a profile file and checks the tables, rows and
' flag it rewrote.
Imports LorneDor

''' <summary>The text-table database: tables written to a .WDB are read back, and the updater migrates an old file.</summary>
Public Class TextDatabaseTests

    Private Shared Function NewFile(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "LorneDorTests")
        Directory.CreateDirectory(dir)
        Dim file = Path.Combine(dir, name)
        ' File.Delete does nothing when the file is missing, so the first run needs no special
        ' case.
        IO.File.Delete(file)
        Return file
    End Function

    ''' <summary>Starts from the built-in database, adds the named tables (each begins with one record) with a text field.</summary>
    Private Shared Function Create(file As String, ParamArray tables() As String) As EFITBaseNET
        Dim db As New EFITBaseNET
        ' An empty name loads the built-in database, whose TabCan table the reload below finds
        ' again.
        Assert.True(db.ELVENODtbLoad(""))
        db.ELVENODtbSetDatabaseFileName(file)
        For Each t In tables
            db.ELVENODtbAddTable(t)
            db.ELVENODtbSetActiveTable(t)
            ' Added after SetActiveTable, so the field goes to the table just created.
            db.ELVENODtbTableAddField("Section", 10, 50)
        Next
        Return db
    End Function

    <Fact>
    Public Sub TablesWrittenToAWdbAreReadBack()
        Dim file = NewFile("device.WDB")
        Dim db = Create(file, "Channels")
        db.ELVENODtbTableAddField("Value", 4, 4)
        ' Each new table already has one record, so this makes two; record pointers count from 1.
        db.ELVENODtbTableAddRecord(1)
        db.ELVENODtbTableRecordsPointerOut = 1
        db("Section") = "RPM"
        db("Value") = "1000"
        db.ELVENODtbTableRecordsPointerOut = 2
        ' A value holding the separator; the read-back only checks that it did not stay as
        ' written.
        db("Section") = "T|oil"
        db("Value") = "90"
        db.ELVENODtbSave()

        Dim back As New EFITBaseNET
        Assert.True(back.ELVENODtbLoad(file))
        Assert.True(back.ELVENODtbTableExists("TabCan"))
        Assert.True(back.ELVENODtbSetActiveTable("Channels"))
        Assert.Equal(2, back.ELVENODtbTableRecordsCount)
        ' FindFirst moves the record pointer to the match, so the next read comes from that
        ' record.
        Assert.True(back.ELVENODtbTableRecordsFindFirst("Section", "RPM"))
        Assert.Equal("1000", back("Value"))
        back.ELVENODtbTableRecordsPointerOut = 2
        ' "|" separates the stored values, so it cannot stay inside one.
        Assert.NotEqual("T|oil", back("Section"))
        Assert.Equal("90", back("Value"))
    End Sub

    <Fact>
    Public Sub UpdaterDropsTheOldCommunicationSettingsOfAProfileDatabase()
        Dim file = NewFile("old.PDB")
        Dim db = Create(file, "Baud", "Settings")
        db.ELVENODtbTableAddRecord(1)
        db.ELVENODtbTableRecordsPointerOut = 1
        db("Section") = "CommDevice"
        db.ELVENODtbTableRecordsPointerOut = 2
        db("Section") = "Display"
        ' A profile database (saving a .PDB sets kind flag 10 to 3) at revision 0.0.0 (flags 4 to 6).
        For flag = 4 To 6
            db.ELVENODtbSetFlag(flag, 0)
        Next
        db.ELVENODtbSave()

        Dim old As New EFITBaseNET
        Assert.True(old.ELVENODtbLoad(file))
        Using updater As New ELVENODtbUpdater
            ' The result is checked by a fresh load, so the updater must write its changes back to
            ' the file.
            updater.UpdateXdb(old)
        End Using

        Dim back As New EFITBaseNET
        Assert.True(back.ELVENODtbLoad(file))
        ' Baud is dropped and the CommDevice row leaves Settings, keeping only Display, and
        ' revision flag 4 goes from 0 to 1.
        Assert.False(back.ELVENODtbTableExists("Baud"))
        back.ELVENODtbSetActiveTable("Settings")
        Assert.Equal(1, back.ELVENODtbTableRecordsCount)
        back.ELVENODtbTableRecordsPointerOut = 1
        Assert.Equal("Display", back("Section"))
        Assert.Equal(1, CInt(back.ELVENODtbGetFlag(4)))
    End Sub

    <Fact>
    Public Sub ACellIsSetInTheRecordFoundByItsKey()
        Dim db = Create(NewFile("setcell.WDB"), "Channels")
        db.ELVENODtbTableAddRecord(1)
        db.ELVENODtbTableRecordsPointerOut = 1
        db("Section") = "RPM"
        db.ELVENODtbTableRecordsPointerOut = 2
        db("Section") = "TPS"
        Dim rx, cx, err As Integer
        ' Finds the record whose Section is TPS and writes "42" into its Field1; rx, cx and err
        ' are passed ByRef for the call to fill.
        Assert.True(db.ELVENODtbTableSetCell("TPS", "Section", "Field1", "42", rx, cx, err))
        ' The read goes through the record pointer, so it is set to record 2, the TPS record.
        db.ELVENODtbTableRecordsPointerOut = 2
        Assert.Equal("42", db("Field1"))
    End Sub

    <Fact>
    Public Sub RemovingAnEarlierTableKeepsTheEditsOfTheActiveOne()
        Dim file = NewFile("remove.WDB")
        Dim db = Create(file, "A", "B")
        db.ELVENODtbTableRecordsPointerOut = 1
        db("Section") = "kept"
        ' Index 2 is table A here, as the check that A is gone shows; B stays active with its
        ' unsaved edit, which the saved file must keep.
        db.ELVENODtbRemoveTable(2)
        db.ELVENODtbSave()

        Dim back As New EFITBaseNET
        Assert.True(back.ELVENODtbLoad(file))
        Assert.False(back.ELVENODtbTableExists("A"))
        Assert.True(back.ELVENODtbSetActiveTable("B"))
        back.ELVENODtbTableRecordsPointerOut = 1
        Assert.Equal("kept", back("Section"))
    End Sub
End Class
