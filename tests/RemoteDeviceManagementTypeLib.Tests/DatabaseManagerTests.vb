' Tests the device database manager served over IPC remoting. The first Client call points the
' registry install path at the checkout's install folder. It then checks that no server already
' answers and hosts the manager itself as a singleton. Later calls only build a proxy and check
' its version. Each test works on a fresh temp file, and the tests cover write and read round
' trips, the date-keyed cache, file locks, password protection and shared per-device string
' arrays. The singleton's caches outlive each test, so tests clear the caches they rely on.
Imports System.Data
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Runtime.Serialization.Formatters
Imports Microsoft.Win32
Imports RemoteDeviceManagementInterface

Public Class DatabaseManagerTests

    ''' <summary>
    ''' Guards the one-time path setup, probe and service registration across all tests of this
    ''' class.
    ''' </summary>
    Private Shared serverUp As Boolean

    ' The database manager hosted on its IPC port the way 006 hosts it when no service answers, and a
    ' client made by RemoteDeviceManagementStartStopClass.
    Private Shared Function Client() As IRemoteDeviceManagementInterface
        If Not serverUp Then
            Dim dir = Path.GetDirectoryName(GetType(DatabaseManagerTests).Assembly.Location)
            ' Walks up parent folders until one holds install/Templates.
            While Not Directory.Exists(Path.Combine(dir, "install", "Templates"))
                ' The trailing slash is trimmed so GetDirectoryName moves up one level instead of
                ' returning the same folder.
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            End While
            Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", Path.Combine(dir, "install"))
            Dim db As IRemoteDeviceManagementInterface = Nothing
            Call New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass().InitRemoting(db)
            ' Nothing means no other server holds the port, so this process can register it.
            Assert.Null(db)
            Dim props As New Hashtable
            props("portName") = "TELLARODbServiceIPCPort"
            props("name") = "TELLAROServiceBasedDatabaseServer"
            ' The server formatter is set to the Low type filter level.
            ChannelServices.RegisterChannel(New IpcChannel(props, New BinaryClientFormatterSinkProvider, New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Low}), False)
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass), "TELLAROServiceBasedDatabaseServer", WellKnownObjectMode.Singleton)
            serverUp = True
        End If
        Dim proxy As IRemoteDeviceManagementInterface = Nothing
        Dim starter As New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
        starter.InitRemoting(proxy)
        ' The first remote call; version 5 confirms the proxy reaches the expected manager.
        Assert.Equal(5L, proxy.Version())
        Return proxy
    End Function

    Private Shared Function NewFile() As String
        ' A new folder per call, so no two tests share a file; the name is always DEVICE1.XML.
        Dim folder = Path.Combine(Path.GetTempPath(), "dm" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, "DEVICE1.XML")
    End Function

    Private Shared Function DeviceDataset(ByVal rpm As Double) As DataSet
        Dim ds As New DataSet("Old")
        With ds.Tables.Add("Channels")
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Value", GetType(Double))
            .Rows.Add("RPM", rpm)
        End With
        Return ds
    End Function

    ''' <summary>
    ''' Returns Nothing when the manager reports a failed read. Otherwise it asserts the signature
    ''' check passed, so it suits only files last written by the manager.
    ''' </summary>
    Private Shared Function Read(ByVal db As IRemoteDeviceManagementInterface, ByVal file As String, Optional ByVal unprotect As Boolean = False, Optional ByVal pwd As String = "") As DataSet
        Dim ds As DataSet = Nothing
        Dim d As Date
        Dim locked, sigExists, sigOk, enc, prot As Boolean
        Dim sig As String = ""
        ' The type 1 here matches the type used in every write of these tests.
        If Not db.Remotable_Read_DATABASE_MACRO(file, 1, ds, d, locked, sigExists, sigOk, sig, enc, prot, unprotect, pwd) Then Return Nothing
        Assert.True(sigOk)
        Return ds
    End Function

    Private Shared Function Value(ByVal ds As DataSet) As Double
        Return CDbl(ds.Tables("Channels").Rows(0)("Value"))
    End Function

    <Fact>
    Public Sub DatabaseIsWrittenReadChangedAndWrittenAgain()
        Dim db = Client()
        Dim file = NewFile()
        Dim locked, enc, prot As Boolean
        ' The dataset is named "Old"; the name "Device" given to the write is what the read
        ' returns.
        Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, DeviceDataset(1000), "Device", False, True, False, "", locked, enc, prot))
        Dim ds = Read(db, file)
        Assert.Equal("Device", ds.DataSetName)
        ds.Tables("Channels").Rows(0)("Value") = 2000.0
        Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, ds, "", False, False, False, "", locked, enc, prot))
        ' Emptying the cache makes the next read come from disk, so 2000 proves the file itself
        ' changed.
        db.ClearDatasetDictionary()
        Assert.Equal(2000.0, Value(Read(db, file)))
    End Sub

    <Fact>
    Public Sub CacheServesTheDatabaseWhileTheFileDateIsUnchanged()
        Dim db = Client()
        Dim file = NewFile()
        Dim locked, enc, prot As Boolean
        db.Remotable_Write_DATABASE_MACRO(file, 1, DeviceDataset(1000), "", False, False, False, "", locked, enc, prot)
        Dim written = IO.File.GetLastWriteTime(file)
        Dim stored As Date
        Assert.True(db.GetStoredDatabaseDate(file, stored))
        ' The stored date matches the file's last write time to the second.
        Assert.Equal(0L, DateDiff(DateInterval.Second, written, stored))
        ' another program changes the file but keeps its date: the cached copy is served
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(">1000<", ">1100<"))
        ' With the old date restored the manager sees no change, so it still serves the cached
        ' 1000.
        IO.File.SetLastWriteTime(file, written)
        Assert.Equal(1000.0, Value(Read(db, file)))
        ' a newer file date makes the manager read the file again
        IO.File.SetLastWriteTime(file, written.AddSeconds(5))
        Dim ds As DataSet = Nothing
        Dim d As Date
        Dim sigExists, sigOk As Boolean
        Dim sig As String = ""
        ' The file is now 5 seconds newer than the cached copy, so GetDataset declines the cache.
        Assert.False(db.GetDataset(file, 1, ds, d, sigExists, sigOk, sig, enc, prot))
        Assert.True(db.Remotable_Read_DATABASE_MACRO(file, 1, ds, d, locked, sigExists, sigOk, sig, enc, prot, False, ""))
        Assert.Equal(1100.0, Value(ds))
        ' The file was edited outside the manager, so its signature no longer matches.
        Assert.False(sigOk)
        db.ClearDatasetDictionary()
        ' Once the cache is cleared no date is kept for the file.
        Assert.False(db.GetStoredDatabaseDate(file, stored))
    End Sub

    <Fact>
    Public Sub LockIsHeldUntilUnlockedAndAWriteWaitsForItThenReleasesIt()
        Dim db = Client()
        ' an empty cache, so that no eviction (20 entries at most) takes the lock away
        db.ClearDatasetDictionary()
        Dim file = NewFile()
        Dim locked, enc, prot As Boolean
        Assert.True(db.DoLock(file, 1))
        ' The lower-cased path finds the lock already held, so lock keys ignore case.
        Assert.False(db.DoLock(file.ToLower, 1))
        db.DoUnlock(file)
        Assert.True(db.DoLock(file, 1))
        Dim sw = Stopwatch.StartNew()
        ' The file is still locked, so the write waits (at least 5 seconds, checked below) before
        ' writing.
        Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, DeviceDataset(1), "", False, False, False, "", locked, enc, prot))
        Assert.True(sw.ElapsedMilliseconds >= 5000)
        ' Locking again succeeds, so the write released the lock it waited on.
        Assert.True(db.DoLock(file, 1))
        db.DoUnlock(file)
    End Sub

    <Fact>
    Public Sub ProtectedDatabaseIsUnprotectedOnDiskWithItsPassword()
        Dim db = Client()
        Dim file = NewFile()
        Dim locked, enc, prot As Boolean
        ' The third flag asks for password protection with "secret"; the out flags report
        ' encrypted and protected.
        Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, DeviceDataset(7), "", False, False, True, "secret", locked, enc, prot))
        Assert.True(enc And prot)
        ' A wrong password makes the read fail, which Read turns into Nothing.
        Assert.Null(Read(db, file, True, "wrong"))
        Assert.Equal(7.0, Value(Read(db, file, True, "secret")))
        ' After unprotecting with the right password the file on disk is plain XML again, once a
        ' byte order mark is skipped.
        Assert.StartsWith("<", IO.File.ReadAllText(file).TrimStart(ChrW(&HFEFF)))
        ' a dataset declared encrypted is never written
        Assert.False(db.Remotable_Write_DATABASE_MACRO(file, 1, DeviceDataset(8), "", True, False, False, "", locked, enc, prot))
        Assert.False(db.Remotable_Write_DATABASE_MACRO_DIRECT(file, 1, DeviceDataset(8), True, False, "", locked, "", enc, prot))
        ' Both refused writes left the file unchanged, so it still reads 7.
        Assert.Equal(7.0, Value(Read(db, file)))
        Assert.Null(Read(db, ""))
    End Sub

    <Fact>
    Public Sub DevicesShareStringArraysByTrimmedUpperCaseName()
        Dim db = Client()
        Dim spok As String() = Nothing
        db.ClearCommonDeviceSpokDictionary()
        ' An unknown name yields a new array of 31 entries; entries start as empty strings, as the
        ' read after the clear shows.
        Assert.True(db.GetCommonDeviceSpok("dev1", spok))
        Assert.Equal(31, spok.Length)
        spok(3) = "on"
        ' " DEV1 " is trimmed and upper-cased, so it updates the same entry that "dev1" and "Dev1"
        ' reach.
        db.SetCommonDeviceSpok(" DEV1 ", spok)
        Dim again As String() = Nothing
        db.GetCommonDeviceSpok("Dev1", again)
        Assert.Equal("on", again(3))
        db.ClearCommonDeviceSpokDictionary()
        db.GetCommonDeviceSpok("dev1", again)
        Assert.Equal("", again(3))
    End Sub

End Class
