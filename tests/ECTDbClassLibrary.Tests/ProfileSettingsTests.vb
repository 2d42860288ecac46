' The first test drives JalvaNo's settings methods on a new profile. Salva_Settaggi creates the
' .PDBX, and its found argument reports whether the variable already existed.
' Carica_SingoloSettaggio and Carica_NSettaggi read back values with a found flag, and
' Cancella_Settaggi removes a variable. The second test writes a legacy .PDB profile with
' EFITBaseNET and expects the first read to return its value and leave a .PDBX beside it.
Imports ECTDbClassLibrary
Imports LandaVik
Imports LorneDor

' Profile settings in <data>\User\<profile>.USR\<profile>.PDBX, through the database manager.
<Collection("Device database")>
Public Class ProfileSettingsTests

    ''' <summary>
    ''' Every call in both tests passes this value.
    ''' </summary>
    Private Shared ReadOnly alter As LorneNex.AlterDeviceEnum = LorneNex.AlterDeviceEnum.DO_NOT_ALTER_DEVICE

    <Fact>
    Public Sub SettingIsSavedReadAndDeletedInANewProfileDatabase()
        Dim sv = DeviceDatabaseTests.NewSession()
        Dim jalvano = sv.JalvaNoObj
        Dim found As Boolean
        jalvano.Salva_Settaggi(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Colour", "Black", found)
        ' the profile database is made from the installed template; the setting was not there yet
        Assert.False(found)
        Assert.True(File.Exists(Path.Combine(Folders.GET_Directory_Data_ECT("User"), "alice.USR", "alice.PDBX")))
        ' Overwriting a variable that the first call created reports found True.
        jalvano.Salva_Settaggi(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Colour", "Red", found)
        Assert.True(found)
        jalvano.Salva_Settaggi(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Size", "12")
        Assert.Equal("Red", jalvano.Carica_SingoloSettaggio(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Colour", found))
        Assert.True(found)
        ' Each tuple is a section and a variable. The results come back in the same order, as a
        ' value (Item1) and a found flag (Item2). Font was never saved, so its flag is False.
        Dim both = jalvano.Carica_NSettaggi(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice",
                                            New List(Of Tuple(Of String, String)) From {Tuple.Create("Display", "Size"), Tuple.Create("Display", "Font")})
        Assert.Equal("12", both(0).Item1)
        Assert.False(both(1).Item2)
        ' found is True because Colour exists; the read that follows then reports it missing.
        jalvano.Cancella_Settaggi(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Colour", found)
        Assert.True(found)
        jalvano.Carica_SingoloSettaggio(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "alice", "Display", "Colour", found)
        Assert.False(found)
    End Sub

    <Fact>
    Public Sub LegacyPdbProfileIsConvertedWhenItIsFirstRead()
        Dim sv = DeviceDatabaseTests.NewSession()
        Dim folder = Path.Combine(Folders.GET_Directory_Data_ECT("User"), "bob.USR")
        Directory.CreateDirectory(folder)
        Dim pdb As New EFITBaseNET
        Assert.True(pdb.ELVENODtbLoad(""))
        pdb.ELVENODtbSetDatabaseFileName(Path.Combine(folder, "bob.PDB"))
        ' The legacy file holds one Settings table with the Section, Variable and Value fields a
        ' setting is kept in.
        pdb.ELVENODtbAddTable("Settings")
        pdb.ELVENODtbSetActiveTable("Settings")
        For Each field In {"Section", "Variable", "Value"}
            pdb.ELVENODtbTableAddField(field, 10, 50)
        Next
        pdb.ELVENODtbTableRecordsPointerOut = 1
        pdb("Section") = "Display"
        pdb("Variable") = "Colour"
        pdb("Value") = "Blue"
        pdb.ELVENODtbSave()
        Dim found As Boolean
        ' No .PDBX exists yet for bob, so the value can only come from the .PDB written above.
        Assert.Equal("Blue", sv.JalvaNoObj.Carica_SingoloSettaggio(sv.MyRemotableDatabaseManagementInterfaceObj, alter, "bob", "Display", "Colour", found))
        Assert.True(found)
        Assert.True(File.Exists(Path.Combine(folder, "bob.PDBX")))
    End Sub

End Class
