''' <summary>
''' Keeps an in-memory cache of device XML databases, keyed by upper-cased full file path, and
''' exposes it through a remotable MarshalByRefObject class. Remotable_Read_DATABASE_MACRO returns
''' the cached DataSet only when the cached date matches the file's last-write time to the second
''' and no unprotect is requested. In every other case it reads the file through the XMLClass
''' instance and refreshes the cache entry. Writes go through Remotable_Write_DATABASE_MACRO and its
''' DIRECT variant, and both reads and writes wrap the file access in DoLock and DoUnlock on the
''' cache entry. SetDataset creates or overwrites entries and trims the registry to its limit before
''' adding one. A separate dictionary holds a string array per device name, created with 31 empty
''' slots on first request.
''' </summary>
Friend Class Module1

    ''' <summary>
    ''' Has an empty body, so calling it has no effect.
    ''' </summary>
    Friend Shared Sub DoNothing()
    End Sub

End Class

Namespace DatabaseCache
''' <summary>
''' Holds cache entries keyed by upper-cased full name and caps how many there are. The remoting
''' class reads and writes _entries directly, so every lookup must use the same upper-casing.
''' </summary>
Class DatabaseRegistry

        ''' <summary>
        ''' The default of 20 is always replaced, because the only constructor assigns it; the
        ''' remoting class passes 10.
        ''' </summary>
        Private MaxLoadedDatabases As Integer = 20 'DEFAULT

        Friend _entries As New Dictionary(Of String, CacheModels.CachedDatabase)

    Sub New(ByVal numberOfActiveDevices As Integer)
        MaxLoadedDatabases = numberOfActiveDevices
        _entries = New Dictionary(Of String, CacheModels.CachedDatabase)
    End Sub

    ''' <summary>
    ''' Returns the entry's IsReady flag, or False when no entry matches the upper-cased name. Any
    ''' exception, such as a Nothing name failing on ToUpper, is swallowed and also gives False.
    ''' </summary>
    Public Function IsCurrent(ByVal completeDbName As String) As Boolean

        Dim risp As Boolean = False
        Try


            Dim key = completeDbName.ToUpper

            If _entries.ContainsKey(key) Then
            Else
                Return False
            End If

            Dim clsObj As CacheModels.CachedDatabase = Nothing
            _entries.TryGetValue(key, clsObj)
            risp = clsObj.IsReady
        Catch ex As Exception

        End Try
        Return risp

    End Function

    ''' <summary>
    ''' Copies the cached date into objectdate and returns whether the entry is fully defined. A
    ''' caller can therefore get a date together with False, for example the default DateTime of a
    ''' placeholder made by DoLock. With no entry, objectdate is left untouched.
    ''' </summary>
    Public Function TryGetStoredDate(ByVal completeDbName As String, ByRef objectdate As DateTime) As Boolean

        Dim risp As Boolean = False
        Try

            Dim key = completeDbName.ToUpper

            If _entries.ContainsKey(key) Then
            Else
                Return False
            End If

            Dim clsObj As CacheModels.CachedDatabase = Nothing
            _entries.TryGetValue(key, clsObj)
            objectdate = clsObj.DatabaseDate
            risp = clsObj.IsFullyDefined

        Catch ex As Exception

        End Try
            Return risp
        End Function


    ''' <summary>
    ''' Frees one slot once the count has reached the limit, so the Add that SetDataset does right
    ''' after keeps the count at the limit. For example, with a limit of 10 and 10 entries, one is
    ''' removed and the new one makes 10 again.
    ''' </summary>
    Friend Function TrimToLimit() As Boolean
        Try

            If _entries.ToList.Count >= MaxLoadedDatabases Then
                ' The first pass spares entries whose file name is DEVICE.DLIX or whose base name
                ' starts with ~. Which other entry goes depends on the dictionary's enumeration
                ' order, not on age or use.
                For Each keyval As KeyValuePair(Of String, CacheModels.CachedDatabase) In _entries
                    If ((IO.Path.GetFileName(keyval.Value.FullDatabaseName).ToUpper <> "Device.DLIX".ToUpper) And
                        Not (IO.Path.GetFileNameWithoutExtension(keyval.Value.FullDatabaseName).ToUpper.StartsWith("~"))) Then
                        _entries.Remove(keyval.Key)
                        ' Leaving the loop right after Remove is required, because continuing to
                        ' enumerate a Dictionary after changing it throws
                        ' InvalidOperationException.
                        Exit For
                    End If
                Next


            End If

            ' Reached when every entry was spared, so a protected entry is evicted after all. On
            ' an empty registry with a limit of 0, First throws and the method returns False.
            If _entries.ToList.Count >= MaxLoadedDatabases Then
                _entries.Remove(_entries.First.Key)
            End If

            ' SetDataset ignores this result and adds its entry either way.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class



End Namespace


Namespace RemoteDeviceManagementTypeLib
    ''' <summary>
    ''' As a MarshalByRefObject, callers in other application domains work on this instance by
    ''' reference. Both dictionaries therefore persist across their calls.
    ''' </summary>
    Public Class RemoteDeviceManagementTypeLibClass
    Inherits MarshalByRefObject
    Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

    ''' <summary>
    ''' Version reports this value, and nothing in the class assigns it.
    ''' </summary>
    Private _Version As Long = 5

    ''' <summary>
    ''' Registry with room for 10 databases; TrimToLimit evicts one before an eleventh is added.
    ''' </summary>
    Dim _cache As New DatabaseCache.DatabaseRegistry(10)

    ''' <summary>
    ''' Performs the XML file reads and writes, and the logging set up by DoLog and DoLogBool.
    ''' </summary>
    Private ECT As New AlreTec.XMLClass
    ''' <summary>
    ''' Per-device string arrays keyed by trimmed, upper-cased device name; the arrays are stored by
    ''' reference, not copied.
    ''' </summary>
    Private commonDevice_Dictionary As New Dictionary(Of String, String())
    Private _skipCommunicationCheck As Boolean = False

    Public Sub DoLog(ByVal fileNameWithoutPath As String) Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.DoLog
        ECT.DoLogInitialization(fileNameWithoutPath)
    End Sub
    Public Sub DoLogBool(ByVal logisactive As Boolean) Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.DoLogBool
        ECT.DoLogInitialization(logisactive)
    End Sub

    'RETURN THE VERSION OF THE DEVICE INTERFACE SO THAT WE CAN CHECK IF THE DEVICE WAS
    'DOWNLOADED IN A PREVIOUS VERSION
    Public Function Version() As Long Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.Version
        Return _Version
    End Function

    Public Sub ClearCommonDeviceSpokDictionary() Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.ClearCommonDeviceSpokDictionary
        commonDevice_Dictionary.Clear()
    End Sub

    ''' <returns>Return true always</returns>
    Public Function GetCommonDeviceSpok(ByVal DeviceName As String, ByRef Spok As String()) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.GetCommonDeviceSpok

        ' Trimming and upper-casing make " pump" and "PUMP" share one entry. A Nothing name throws
        ' NullReferenceException here, and it is not caught.
        DeviceName = DeviceName.Trim.ToUpper

        If Not commonDevice_Dictionary.ContainsKey(DeviceName) Then
            ' ReDim Spok(30) gives 31 elements, indices 0 to 30, each set to an empty string
            ' before the array is stored.
            ReDim Spok(30)
            For i = 0 To UBound(Spok)
                Spok(i) = ""
            Next
            commonDevice_Dictionary.Add(DeviceName, Spok)
        End If

        ' Hands back the stored array itself, so changing its elements in the caller changes the
        ' cached entry without any call to SetCommonDeviceSpok.
        If Not commonDevice_Dictionary.TryGetValue(DeviceName, Spok) Then
            For i = 0 To UBound(Spok)
                Spok(i) = ""
            Next
        End If

        Return True

    End Function

    ''' <param name="DeviceName"> Upper cased name of the device </param>
    ''' <returns>Return true always</returns>
    Public Function SetCommonDeviceSpok(ByVal DeviceName As String, ByVal Spok As String()) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.SetCommonDeviceSpok

        ' Stores the caller's array reference, so the caller's later edits to it show up in
        ' GetCommonDeviceSpok. A Nothing array is stored as is, and the length is never checked.
        DeviceName = DeviceName.Trim.ToUpper

        If Not commonDevice_Dictionary.ContainsKey(DeviceName) Then
            commonDevice_Dictionary.Add(DeviceName, Spok)
        Else
            commonDevice_Dictionary(DeviceName) = Spok
        End If

        Return True

    End Function

    ''' <summary>
    ''' this variable is used to disable check communication with real device ( ONLY for debug )
    ''' </summary>
    Public Property SkipCommunicationCheck As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.SkipCommunicationCheck
        Get
            Return _skipCommunicationCheck
        End Get
        Set(ByVal value As Boolean)
            _skipCommunicationCheck = value
        End Set
    End Property

    ''' <param name="DatabaseFullName">      Upper cased name and fullpath of the Device XML Database</param>
    ''' <param name="DatabaseDate">          Returns the date stored in the database cache</param>
    ''' <returns>True if the database in the cache is fully defined</returns>
    Public Function GetStoredDatabaseDate(ByVal DatabaseFullName As String,
                                              ByRef DatabaseDate As DateTime) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.GetStoredDatabaseDate

        ' The date is written only when an entry exists. True means that entry is fully defined,
        ' not that the file is unchanged.
        Return _cache.TryGetStoredDate(DatabaseFullName, DatabaseDate)

    End Function

    ''' <param name="DatabaseFullName">               Upper cased name and fullpath of the Device XML Database</param>
    ''' <param name="databaseFileDateTime">           Returns the last modified date of the database file</param>
    ''' <returns>True if the date of the database file was read</returns>
    Public Function GetDatabaseFileDate(ByVal DatabaseFullName As String, ByRef databaseFileDateTime As DateTime) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.GetDatabaseFileDate

        Try
            ' FileDateTime returns the last-write time. A missing file or bad path throws, which
            ' is caught, leaving the output unchanged and returning False.
            databaseFileDateTime = FileSystem.FileDateTime(DatabaseFullName)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Calls DoLock repeatedly, with no pause, until it succeeds or more than 5000 ms have passed.
    ''' For an uncached name, the first DoLock adds a locked placeholder and succeeds at once. Both
    ''' callers discard the result and continue after a timeout.
    ''' </summary>
    Private Function WaitForLock(ByVal cleanDatabaseFullName As String, ByVal databasetype As Integer) As Boolean

        Dim sw As Stopwatch = Stopwatch.StartNew()
        While True
            If DoLock(cleanDatabaseFullName, databasetype) Then
                Return True
            End If
            If sw.ElapsedMilliseconds > 5000 Then
                Return False
            End If
        End While

    End Function

    Private Function TryToReadFromFileSystem(ByVal cleanDatabaseFullName As String,
                                             ByVal DoUnprotect As Boolean,
                                             ByVal passwordToUnprotect As String,
                                             ByRef DatabaseDataset As DataSet,
                                             ByRef DatabaseDate As DateTime,
                                             ByRef isLocked As Boolean,
                                             ByRef SignatureExists As Boolean,
                                             ByRef SignatureIsOk As Boolean,
                                             ByRef SignatureValue As String,
                                             ByRef DatabaseIsEncrypted As Boolean,
                                             ByRef DatabaseIspasswordProtected As Boolean
    ) As Boolean

        ' A fresh DataSet is handed out even when the read fails.
        DatabaseDataset = New DataSet
        ' Type 1 is used for the lock and for the cache entry stored below, whatever type the
        ' caller works with.
        WaitForLock(cleanDatabaseFullName, 1)

        Dim res As Boolean
        Try
            If ECT.Read_DATABASE_AS_XML_FROM_FILESYSTEM(cleanDatabaseFullName,
                                                            DoUnprotect,
                                                            passwordToUnprotect,
                                                            DatabaseDataset,
                                                            isLocked,
                                                            SignatureExists,
                                                            SignatureIsOk,
                                                            SignatureValue,
                                                            DatabaseIsEncrypted,
                                                            DatabaseIspasswordProtected
                                                            ) Then

                ' The cache date is the file's last-write time, which later reads compare against
                ' to decide whether the cache is current.
                DatabaseDate = FileSystem.FileDateTime(cleanDatabaseFullName)

                ' busy False unlocks the entry, and fullyDefined True lets GetDataset count it as
                ' a hit.
                SetDataset(cleanDatabaseFullName,
                               1,
                               DatabaseDataset,
                               DatabaseDate,
                               True,
                               False,
                               SignatureExists,
                               SignatureIsOk,
                               SignatureValue,
                               DatabaseIsEncrypted,
                               DatabaseIspasswordProtected
                               )
                res = True
            Else
                res = False
            End If
        Catch ex As Exception
            res = False
        End Try
        ' Runs after success, failure and caught exceptions alike, so the lock taken above is
        ' released. DoUnlock upper-cases again, so this ToUpper changes nothing.
        DoUnlock(cleanDatabaseFullName.ToUpper)

        Return res

    End Function

    ''' <summary>
    ''' Returns what the existing entry's DoLock reports. For an uncached name it adds, through
    ''' SetDataset, a placeholder that is already locked, not fully defined and dated with the
    ''' default DateTime, then reports success. Adding it may evict another entry.
    ''' </summary>
    Public Function DoLock(ByVal databaseFullName As String, ByVal databaseType As Integer) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.DoLock

        Dim isLocked As Boolean = False
        Dim databaseObjectFound As Boolean = False
        Dim key = databaseFullName.ToUpper

        If _cache._entries.ContainsKey(key) Then
            Dim clsObj As CacheModels.CachedDatabase = Nothing
            Dim retVal As Boolean = _cache._entries.TryGetValue(key, clsObj)

            If retVal Then
                isLocked = clsObj.DoLock
                databaseObjectFound = True
            End If
        End If

        If Not databaseObjectFound Then ' Add empty value
            Dim ds As New DataSet
            SetDataset(databaseFullName, databaseType, ds, Nothing,
                           False, True, False, False, "", False, False)
            isLocked = True
        End If

        Return isLocked

    End Function

    ''' <summary>
    ''' Names without an entry are ignored.
    ''' </summary>
    Public Sub DoUnlock(ByVal databaseFullName As String) Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.DoUnlock

        Dim key = databaseFullName.ToUpper

        If _cache._entries.ContainsKey(key) Then
            Dim clsObj As CacheModels.CachedDatabase = Nothing
            Dim retVal As Boolean = _cache._entries.TryGetValue(key, clsObj)

            If retVal Then
                clsObj.DoUnlock()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes the dataset under the entry lock. On success it caches that same DataSet with the new
    ''' file date, so the next read of the unchanged file is served from memory.
    ''' </summary>
    Private Function TryToWriteOnFileSystem(ByVal cleanDatabaseFullName As String,
                                               ByVal databaseType As Integer,
                                               ByVal databaseDataset As DataSet,
                                               ByRef isLocked As Boolean,
                                               Optional ByRef signatureValue As String = "",
                                               Optional ByVal protectWithPassword As Boolean = False,
                                               Optional ByVal passwordToProtect As String = "",
                                               Optional ByRef databaseIsEcncrypted As Boolean = False,
                                               Optional ByRef databaseIspasswordProtected As Boolean = False
    ) As Boolean

        Dim res As Boolean = False

        WaitForLock(cleanDatabaseFullName, databaseType)
        If ECT.Write_DATABASE_AS_XML_TO_FILESYSTEM(cleanDatabaseFullName, databaseDataset, protectWithPassword, passwordToProtect,
                                                       isLocked, signatureValue, databaseIsEcncrypted, databaseIspasswordProtected) Then
            Try
                Dim fileDate As DateTime = FileSystem.FileDateTime(cleanDatabaseFullName)
                ' The signature is recorded as present and valid with the value the writer
                ' returned, and busy False unlocks the entry.
                SetDataset(cleanDatabaseFullName,
                                   databaseType,
                                   databaseDataset,
                                   fileDate,
                                   True,
                                   False,
                                   True,
                                   True,
                                   signatureValue,
                                   databaseIsEcncrypted,
                                   databaseIspasswordProtected
                                   )
                res = True

            Catch
                ' Reached when the file date cannot be read after the write. The cache keeps its
                ' previous contents, such as a placeholder, which GetDataset does not count as a
                ' hit.
                res = False
            End Try
        End If

        DoUnlock(cleanDatabaseFullName.ToUpper)

        Return res

    End Function

    ''' <summary>
    ''' Returns False for a dataset declared encrypted, without touching the file or the ByRef
    ''' outputs; otherwise it hands everything to TryToWriteOnFileSystem. Although Private, it stays
    ''' callable through the interface it implements.
    ''' </summary>
    Private Function Remotable_Write_DATABASE_MACRO_DIRECT(ByVal cleanDatabaseFullName As String,
                                                               ByVal databaseType As Integer,
                                                               ByVal databaseDataset As DataSet,
                                                               ByVal externallyDeclaredAsEncrypted As Boolean,
                                                               ByVal protectWithPassword As Boolean,
                                                               ByVal passwordToProtect As String,
                                                               ByRef isLocked As Boolean,
                                                               ByRef signatureValue As String,
                                                               ByRef databaseIsEcncrypted As Boolean,
                                                               ByRef databaseIspasswordProtected As Boolean
    ) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.Remotable_Write_DATABASE_MACRO_DIRECT


        If externallyDeclaredAsEncrypted Then
            Return False
        End If

        Return TryToWriteOnFileSystem(cleanDatabaseFullName,
                                          databaseType,
                                          databaseDataset,
                                          isLocked,
                                          signatureValue,
                                          protectWithPassword,
                                          passwordToProtect,
                                          databaseIsEcncrypted,
                                          databaseIspasswordProtected
                                          )

    End Function

    ''' <summary>
    ''' When the dataset is not declared encrypted, it renames it to datasetName if one is given
    ''' (changing the caller's object). It then optionally runs
    ''' VerificaFormaleCampiDelleTabelleDelDataset on it and writes through the DIRECT method. A
    ''' declared-encrypted dataset gives False, with nothing written.
    ''' </summary>
    Private Function Remotable_Write_DATABASE_MACRO(ByVal cleanDatabaseFullName As String,
                                                       ByVal databaseType As Integer,
                                                       ByVal databaseDataset As DataSet,
                                                       ByVal datasetName As String,
                                                       ByVal isDeclaredAsEncrypted As Boolean,
                                                       ByVal VerificaFormaleCampiRichiesta As Boolean,
                                                       ByVal doProtectWithPassword As Boolean,
                                                       ByVal passwordToProtect As String,
                                                       ByRef isLocked As Boolean,
                                                       ByRef databaseIsEncrypted As Boolean,
                                                       ByRef databaseIsPasswordProtected As Boolean
    ) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.Remotable_Write_DATABASE_MACRO

        Dim OutputValue As Boolean = False
        Dim signatureValue As String
        If Not isDeclaredAsEncrypted Then
            If datasetName <> "" Then
                If databaseDataset.DataSetName <> datasetName Then
                    databaseDataset.DataSetName = datasetName
                End If
            End If

            If Not VerificaFormaleCampiRichiesta Then
            Else
                LandaVik.DataSetUtilitiesModule.VerificaFormaleCampiDelleTabelleDelDataset(databaseDataset)
            End If

            ' The signature produced by the write ends up only in the cache entry; this method
            ' does not return it.
            signatureValue = ""
            ' isDeclaredAsEncrypted is always False here, so the DIRECT method's refusal check
            ' never fires from this call.
            If Remotable_Write_DATABASE_MACRO_DIRECT(cleanDatabaseFullName,
                                                       databaseType,
                                                       databaseDataset,
                                                       isDeclaredAsEncrypted,
                                                       doProtectWithPassword,
                                                       passwordToProtect,
                                                       isLocked,
                                                       signatureValue,
                                                       databaseIsEncrypted,
                                                       databaseIsPasswordProtected
                                                       ) Then
                OutputValue = True
            End If

        End If

        Return OutputValue
    End Function


    ''' <summary>
    ''' With doUnprotect set and a successful file read, the data is written straight back with
    ''' protectWithPassword False, refreshing the cache with the new file date.
    ''' </summary>
    Public Function Remotable_Read_DATABASE_MACRO(ByVal cleanDatabaseFullName As String,
                                                     ByVal databaseType As Integer,
                                                     ByRef databaseDataset As DataSet,
                                                     ByRef databaseDate As Date,
                                                     ByRef isLocked As Boolean,
                                                     ByRef signatureExists As Boolean,
                                                     ByRef signatureIsOk As Boolean,
                                                     ByRef signatureValue As String,
                                                     ByRef databaseisEncrypted As Boolean,
                                                     ByRef databaseIsPasswordProtected As Boolean,
                                                     ByVal doUnprotect As Boolean,
                                                     ByVal passwordToUnprotect As String
     ) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.Remotable_Read_DATABASE_MACRO

        Dim OutputValue As Boolean = False

        ' A Nothing name also equals "" under Visual Basic string comparison, so it is rejected
        ' here too, before any cache or file access.
        If cleanDatabaseFullName = "" Then
            Return False
        End If

        ' Cleared first so a failed lookup leaves no caller values behind; the read paths below
        ' may set them again.
        databaseIsPasswordProtected = False
        databaseisEncrypted = False

        Dim databaseinCacheExists As Boolean = False
        Dim fileIsNotModified As Boolean = False

        Dim databaseDateFromFileSystem As Date
        ' Set only when a fully defined entry exists and the file date is readable. The And below
        ' evaluates both calls, and TryGetStoredDate already overwrites the caller's databaseDate
        ' with the cached date.
        Dim databaseDateFromCacheReadCorrectly As Boolean = False

        ' READ DATE FROM CACHE AND DATABASE FILE
        If _
            _cache.TryGetStoredDate(cleanDatabaseFullName, databaseDate) _
            And
            Me.GetDatabaseFileDate(cleanDatabaseFullName, databaseDateFromFileSystem) Then
            databaseDateFromCacheReadCorrectly = True
        End If

        ' CHECK FILE LAST MODIFIED DATE MATCHING
        If databaseDateFromCacheReadCorrectly Then
            Try
                ' A result of 0 means the dates agree at one-second resolution. An exception
                ' leaves fileIsNotModified False, which forces a file read.
                If DateDiff(DateInterval.Second, databaseDate, databaseDateFromFileSystem) = 0 Then
                    fileIsNotModified = True
                End If
            Catch ex As Exception
            End Try
        End If

        ' IF FILE IS NOT MODIFIED TRY TO READ DATA FROM CACHE
        If fileIsNotModified And Not doUnprotect Then
            ' GetDataset repeats the date and fully-defined check. The literal 1 fills its ByRef
            ' type parameter, so the cached type is discarded, and isLocked is not set on this
            ' path.
            If Me.GetDataset(cleanDatabaseFullName, 1, databaseDataset, databaseDate, signatureExists, signatureIsOk, signatureValue, databaseisEncrypted, databaseIsPasswordProtected) Then
                databaseinCacheExists = True
                OutputValue = True
            End If
        End If

        ' READ DATA FROM FILE
        If Not databaseinCacheExists Then
            ' Taken on a cache miss, on a changed file, or whenever doUnprotect is set.
            OutputValue = TryToReadFromFileSystem(cleanDatabaseFullName,
                                                       doUnprotect,
                                                       passwordToUnprotect,
                                                       databaseDataset,
                                                       databaseDate,
                                                       isLocked,
                                                       signatureExists,
                                                       signatureIsOk,
                                                       signatureValue,
                                                       databaseisEncrypted,
                                                       databaseIsPasswordProtected
                                                       )

            If OutputValue And doUnprotect Then
                ' The rewrite result replaces the read result, so a failed rewrite reports False
                ' even though databaseDataset already holds the data.
                OutputValue = Remotable_Write_DATABASE_MACRO_DIRECT(cleanDatabaseFullName, databaseType, databaseDataset, False, False, "", isLocked, signatureValue, databaseisEncrypted, databaseIsPasswordProtected)
            End If
        End If

        Return OutputValue
    End Function

    ''' <summary>
    ''' Copies every field of the entry into the outputs whenever an entry exists, even if it then
    ''' returns False. True requires a fully defined entry whose date matches the file's current
    ''' last-write time to the second; a missing file throws inside the Try and gives False.
    ''' </summary>
    Public Function GetDataset(ByVal cleanDatabaseFullName As String, ByRef databaseType As Integer, ByRef db As DataSet, ByRef databaseDate As DateTime, ByRef signatureExists As Boolean, ByRef signatureIsOk As Boolean, ByRef signatureValue As String, ByRef databaseIsEncrypted As Boolean, ByRef databaseIsPasswordProtected As Boolean) As Boolean Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.GetDataset

        Dim res As Boolean = False

        Dim key = cleanDatabaseFullName.ToUpper

        If _cache._entries.ContainsKey(key) Then
            Dim clsObj As CacheModels.CachedDatabase = Nothing
            Dim retVal As Boolean = _cache._entries.TryGetValue(key, clsObj)

            If retVal Then
                db = clsObj.DatabaseDataset
                databaseType = clsObj.DatabaseType
                databaseDate = clsObj.DatabaseDate
                signatureExists = clsObj.SignatureExists
                signatureIsOk = clsObj.SignatureIsOk
                signatureValue = clsObj.SignatureValue
                databaseIsEncrypted = clsObj.DatabaseIsEncrypted
                databaseIsPasswordProtected = clsObj.DatabaseIsPasswordProtected

                Dim fileIsNotModified As Boolean = False
                Try
                    fileIsNotModified = DateDiff(DateInterval.Second, databaseDate, FileSystem.FileDateTime(cleanDatabaseFullName)) = 0
                Catch ex As Exception
                End Try

                res = clsObj.IsFullyDefined And fileIsNotModified
            End If
        End If

        Return res

    End Function


    ''' <summary>
    ''' Reuses an existing entry object and overwrites all its fields, or adds a new one after
    ''' TrimToLimit has made room. busy decides whether DoLock or DoUnlock is called on the entry,
    ''' so any call with busy False unlocks it.
    ''' </summary>
    Public Sub SetDataset(ByVal cleanDatabaseFullName As String, ByVal databaseType As Integer, ByVal databaseDataset As DataSet, ByVal databaseDate As DateTime, ByVal fullyDefined As Boolean, ByVal busy As Boolean, ByVal signatureExists As Boolean, ByVal signatureIsOk As Boolean, ByVal signatureValue As String, ByVal databaseIsEncrypted As Boolean, ByVal databaseIsPasswordProtected As Boolean) Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.SetDataset

        ' Used only when no cached entry is found below.
        Dim clsObj1 As New CacheModels.CachedDatabase

        Dim retVal As Boolean = False

        Dim key = cleanDatabaseFullName.ToUpper
        If _cache._entries.ContainsKey(key) Then
            Dim clsObj As CacheModels.CachedDatabase = Nothing
            retVal = _cache._entries.TryGetValue(key, clsObj)

            If retVal Then
                clsObj1 = clsObj
            End If

        End If

        If busy Then
            clsObj1.DoLock()
        Else
            clsObj1.DoUnlock()
        End If
        clsObj1.DatabaseType = databaseType
        clsObj1.IsFullyDefined = fullyDefined
        clsObj1.FullDatabaseName = cleanDatabaseFullName.ToUpper
        clsObj1.DatabaseDate = databaseDate
        clsObj1.DatabaseDataset = databaseDataset
        clsObj1.SignatureExists = signatureExists
        clsObj1.SignatureIsOk = signatureIsOk
        clsObj1.SignatureValue = signatureValue
        clsObj1.DatabaseIsEncrypted = databaseIsEncrypted
        clsObj1.DatabaseIsPasswordProtected = databaseIsPasswordProtected

        Try
            If retVal Then
                ' Reassigns the object already held under this key.
                _cache._entries(key) = clsObj1
            Else
                ' TrimToLimit runs before Add so the count stays within the limit. It may evict
                ' any entry, including a locked one, and exceptions from Add are swallowed.
                _cache.TrimToLimit()
                _cache._entries.Add(key, clsObj1)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Drops every entry, including placeholders and their lock state, so the next read of any
    ''' database goes to the file.
    ''' </summary>
    Public Sub ClearDatasetDictionary() Implements RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface.ClearDatasetDictionary

        _cache._entries.Clear()

    End Sub

End Class
End Namespace
