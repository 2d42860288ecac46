' Finds the database files kept in a user's folder under the ECT data directory and collects the
' device or database names those files refer to. GetUserDatabaseFiles builds the path
' USER\<DirectoryName>.USR, starts two new lists and hands them to ScanUserFolder, which walks the
' subfolders and recurses into .SUS folders. Every database file found is appended to ArrDB_User
' and then read by ExtractDeviceNames, which appends upper-cased names to ArrDB without
' duplicates. A wait cursor is shown while the scan runs.
Option Compare Text

Imports System.IO
Imports LandaVik.Folders
Imports LandaVik.StringModule
Imports LorneDor
Imports LorneDor.ELVENODbModule

Namespace UserDataScanner
Friend Module UserDatabaseScanner

    Private DbCollection As Collection

    Public Sub GetUserDatabaseFiles(ByVal DirectoryName As String, ByRef ArrDB As List(Of String), ByRef ArrDB_User As List(Of String))
        Cursor.Current = Cursors.WaitCursor
        Dim sPath_user As String

        ' With DirectoryName ALPHA, the scanned folder is the data folder followed by
        ' USER\ALPHA.USR.
        sPath_user = GET_Directory_Data_ECT("") & "\USER\"
        sPath_user = sPath_user & DirectoryName & ".USR"

        ' Both lists are replaced, so anything the caller passed in is discarded and the results
        ' come only from this scan.
        ArrDB_User = New List(Of String)

        ArrDB = New List(Of String)

        'Gets the user's databases in the user's folder
        ScanUserFolder(sPath_user, ArrDB_User, ArrDB)
        ' ExtractDeviceNames already skips names it has stored, so this Distinct is a second pass
        ' over names that are normally unique already.
        ArrDB = ArrDB.Distinct().ToList()

        Cursor.Current = Cursors.Default
    End Sub
    Private Sub ScanUserFolder(ByRef SPath_user As String, ByRef ArrDB_User As List(Of String), ByRef ArrDB As List(Of String))
        'Scans the directories of the current Directory
        Dim BID As String()
        Dim SDir As String
        Dim sDB As String
        Dim SPath_dev As String
        Dim DirIndex As Integer

        ' Only immediate subfolders are examined; files lying directly in the folder are ignored,
        ' and GetDirectories throws if the folder does not exist.
        BID = Directory.GetDirectories(SPath_user)

        For DirIndex = 0 To UBound(BID)
            SDir = BID(DirIndex)
            With My.Computer.FileSystem.GetFileInfo(SDir)
                ' For a folder named PLANT.WIN, Name is PLANT.WIN and Extension is .WIN, so sDB is
                ' PLANT.
                sDB = LeftSafe(.Name, SafeLen(.Name) - SafeLen(.Extension))  'Characters before the extension

                ' InStr returning 1 means the extension starts with .WIN, compared without regard
                ' to case, so a folder ending .win or .WINX also matches.
                If InStr(UCase(.Extension), ".WIN", CompareMethod.Text) = 1 Then
                    ' The database file must share the folder's base name, e.g.
                    ' PLANT.WIN\PLANT.WDB; the .WDB and .WDBX checks are independent, so one
                    ' folder can contribute both.
                    SPath_dev = SPath_user & "\" & sDB & ".WIN" & "\" & sDB & ".WDB"
                    If File.Exists(SPath_dev) = True Then
                        ArrDB_User.Add(SPath_dev)
                        ExtractDeviceNames(SPath_dev, ArrDB)
                    End If
                    SPath_dev = SPath_user & "\" & sDB & ".WIN" & "\" & sDB & ".WDBX"
                    If File.Exists(SPath_dev) = True Then
                        ArrDB_User.Add(SPath_dev)
                        ExtractDeviceNames(SPath_dev, ArrDB)
                    End If
                ElseIf InStr(UCase(.Extension), ".CWD", CompareMethod.Text) = 1 Then
                    ' CWD folders follow the same pattern with .CDB and .WDBX, e.g.
                    ' SITE.CWD\SITE.CDB.
                    SPath_dev = SPath_user & "\" & sDB & ".CWD" & "\" & sDB & ".CDB"
                    If File.Exists(SPath_dev) = True Then
                        ArrDB_User.Add(SPath_dev)
                        ExtractDeviceNames(SPath_dev, ArrDB)
                    End If

                    SPath_dev = SPath_user & "\" & sDB & ".CWD" & "\" & sDB & ".WDBX"
                    If File.Exists(SPath_dev) = True Then
                        ArrDB_User.Add(SPath_dev)
                        ExtractDeviceNames(SPath_dev, ArrDB)
                    End If
                ElseIf InStr(UCase(SDir), ".SUS", CompareMethod.Text) > 0 Then 'It should be the subdirectories
                    ' Recursion reuses the same two lists, so files found at every depth
                    ' accumulate together.
                    ScanUserFolder(SDir, ArrDB_User, ArrDB)
                End If
            End With
        Next DirIndex
    End Sub

    ''' <summary>
    ''' .WDB and .CDB files are read as ELVENO databases, and any five-character extension ending in X,
    ''' such as .WDBX, is read as XML. Names already in ArrDB are not added again.
    ''' </summary>
    Public Sub ExtractDeviceNames(ByVal FileName As String, ByRef ArrDB As List(Of String))  'Obtains the databases associated with a user
        'Declare Variables/Constants
        Dim sExt As String = Path.GetExtension(FileName).ToUpper
        Dim Db_Work As EFITBaseNET
        Dim OpenFlag As Boolean
        Dim RecordCount As Integer
        Dim RecordIndex As Integer
        Dim DbName As String
        Dim DeviceName As String

        Select Case sExt
            Case ".WDB", ".CDB"
                'Verifies that the file exists and connects me to the DB
                If File.Exists(FileName) = True Then
                    Db_Work = New EFITBaseNET
                    'Database open
                    If ELVENODbOpen(Db_Work, FileName, OpenFlag, "", False, False) = True Then
                        'Database table open
                        If Db_Work.ELVENODtbTableExists("WinCfg") = True Then
                            Db_Work.ELVENODtbSetActiveTable("WinCfg")
                            RecordCount = Db_Work.ELVENODtbTableRecordsCount

                            ' Records are numbered from 1; an empty table gives RecordCount 0 and
                            ' the loop does not run.
                            For RecordIndex = 1 To RecordCount
                                Db_Work.ELVENODtbTableRecordsPointerOut = RecordIndex
                                'Very important to remove the spaces at the end of the trim otherwise if the db is a subelement it will no longer be able to.
                                DbName = Trim(UCase(Db_Work.ELVENODtbTableRecordSet("DBName")))
                                ' Strips any folder and extension after trimming and upper-casing,
                                ' e.g. a stored value DEVICE\Engine.ddb becomes ENGINE.
                                DbName = Path.GetFileNameWithoutExtension(DbName)
                                If DbName <> "" Then
                                    If ArrDB.Contains(DbName) = False Then
                                        ArrDB.Add(DbName)
                                    End If
                                End If
                            Next RecordIndex
                        Else
                            'If the databases have been deleted from the user
                            'list the physical bases of the user
                            If Db_Work.ELVENODtbTableExists("WinCfgInfo") = True Then
                                Db_Work.ELVENODtbSetActiveTable("WinCfgInfo")
                                'Verify that the Device field exists
                                If Db_Work.ELVENODtbTableFieldExists("Device") = True Then
                                    ' Only the record the table currently points at is read here;
                                    ' unlike WinCfg, there is no loop over records.
                                    DeviceName = Trim(UCase(Db_Work.ELVENODtbTableRecordSet("Device")))
                                    DeviceName = Path.GetFileNameWithoutExtension(DeviceName)
                                    If DeviceName <> "" Then
                                        If ArrDB.Contains(DeviceName) = False Then
                                            ArrDB.Add(DeviceName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        Db_Work.Dispose()
                    End If
                End If
            Case Else
                If sExt.Length > 4 Then
                    ' Substring(4) is everything after the fourth character, so .WDBX gives X
                    ' while .WDBXX gives XX and is ignored.
                    If sExt.Substring(4) = "X" Then
                        Try
                            Dim ds As New DataSet
                            ' Any error while reading or walking the tables is swallowed by the
                            ' Catch below; names added before the error stay in ArrDB.
                            ds.ReadXml(FileName, XmlReadMode.ReadSchema)
                            For Each dt As DataTable In ds.Tables
                                If dt.Columns.Contains("DeviceName") Then
                                    If dt.Rows.Count > 0 Then
                                        For Each row As DataRow In dt.Rows
                                            ' A DBNull DeviceName makes CStr throw, which ends
                                            ' processing of all remaining rows and tables.
                                            Dim rowDeviceName As String = UCase(CStr(row("DeviceName")))
                                            ' The name is wrapped in a device path and then cut
                                            ' back, so ENGINE stays ENGINE, while a value like A\B
                                            ' reduces to B.
                                            rowDeviceName = ".\DEVICE\" & rowDeviceName & ".DEV\" & rowDeviceName & ".DDB"
                                            rowDeviceName = Path.GetFileNameWithoutExtension(rowDeviceName)
                                            If rowDeviceName <> "" Then
                                                If ArrDB.Contains(rowDeviceName) = False Then
                                                    ArrDB.Add(rowDeviceName)
                                                End If
                                            End If
                                        Next row
                                    End If
                                End If
                            Next
                            ds = Nothing
                        Catch ex As Exception
                        End Try
                    End If
                End If
        End Select
    End Sub

End Module
End Namespace
