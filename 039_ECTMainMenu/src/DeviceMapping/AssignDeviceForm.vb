' Lets the user map each device database found by GetUserDatabaseFiles to a device from the device
' list, then writes those choices into the user's configuration files. On load, the form builds
' one grid row per scanned name. Column 0 holds the current name, and column 1 holds a per-row
' combo of "_NOCHANGE" plus eligible devices, preselected to the current name when it is listed.
' ApplyDeviceChanges first reads each chosen device to get a CAN id per row. It then rewrites
' DBName and CanAdr in WDB files, Device in CDB files and DeviceName in DDBX XML files. The fields
' filled at load and the grid contents carry the state between these steps. Option Compare Text
' makes the = and <> string comparisons in this file ignore case, and several checks below rely on
' that.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports TalvaLor
Imports ECTDbClassLibrary
Imports LorneDor
Imports LandaVik
Imports TorriRix
Imports IxneLor.FormAndControlModule
Imports EcuMainMenuApp
Imports ToolWindowManagement
Imports TelvaVik
Imports UserDataScanner
Namespace DeviceMapping
Partial Friend Class AssignDeviceForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Passed to GetUserDatabaseFiles at load. ApplyDeviceChanges walks it twice: once for WDB/CDB
	''' files and once for DDBX files, chosen by extension.
	''' </summary>
	Dim PasswordArray As List(Of String)
	''' <summary>
	''' Also passed to GetUserDatabaseFiles at load. The load loop adds one grid row per entry, so
	''' row order follows this list.
	''' </summary>
	Dim DDBfilenameCollection As List(Of String)

    ''' <summary>
    ''' Closes without calling ApplyDeviceChanges, so no file is touched.
    ''' </summary>
    Private Sub cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel.Click
        Me.Close()
    End Sub
    Private Sub AssignDevice_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode

        Select Case KeyCode

            ' Escape behaves like Cancel: the form closes and nothing is applied.
            Case System.Windows.Forms.Keys.Escape
                Me.Close()

        End Select
    End Sub
	Private Sub AssignDevice_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Carico_lingua_form(MenuItemHelper.MenuData, MainMenuStartup.LanguageCode, Me, Me.Name, False)

        ' The form is disabled while the scan fills the two lists, so no input reaches it before
        ' the grid exists.
        Me.Enabled = False
        UserDatabaseScanner.GetUserDatabaseFiles(MainMenuStartup.LastErrorMessage, DDBfilenameCollection, PasswordArray)
        Me.Enabled = True

        ' The icon takes the grid's default cell colour, so it blends with the normal (non-orange)
        ' rows.
        FeIcon.BackColor = MappaDevice.DefaultCellStyle.BackColor

        ' Only four columns of this table are used below: ChildrenCount, Main, MultiDevice and
        ' DeviceName.
        Dim dt As DataTable = MainMenuStartup.DevicesXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(MainMenuStartup.DeviceManagementService, MainMenuStartup.Agent32Service, MainMenuStartup.AlterDeviceMode, ToolWindowController.GetMainMenuWindowName(), False, True, MainMenuStartup.IsMinimizeAllowed)
        ' qui li mette tutti
        MappaDevice.Rows.Clear()
        ' Header texts come from the menu data by this form's name, so they follow the loaded
        ' language.
        MappaDevice.Columns(0).HeaderText = MenuItemHelper.GetMenuItemByName(Me.Name, "CURRENTDDB")
        MappaDevice.Columns(1).HeaderText = MenuItemHelper.GetMenuItemByName(Me.Name, "NEWDDB")


        Dim i As Integer
        For i = 0 To DDBfilenameCollection.Count - 1

            Dim DriveLetter As String = ""
            Dim FilePath As String = ""
            Dim DDBfilename As String = ""

            ' The third output is used as the device name shown and matched in the row; the other
            ' outputs are not used here.
            Split_FileName_Into_Parts(DDBfilenameCollection(i), DriveLetter, DDBfilename, FilePath)
            MappaDevice.Rows.Add()
            ' ora cerco di inserire i DDBfilename disponibili nella DDB


            Dim Rigacombo As New DataGridViewComboBoxCell()
            ' "_NOCHANGE" is always item 0, so it is the fallback selection and the marker the
            ' apply passes skip.
            Rigacombo.Items.Add("_NOCHANGE")

            Dim j As Integer

            For j = 0 To dt.Rows.Count - 1

                ' A device is offered when it has no children, or when ChildrenCount is negative
                ' and it is a main device. Multi-device main entries are upper-cased. For example,
                ' ChildrenCount 0 "Pump" adds "Pump"; -1 with Main and MultiDevice adds "PUMP"; a
                ' positive count adds nothing.
                If CInt(dt.Rows(j)("ChildrenCount")) = 0 Then
                    Rigacombo.Items.Add(StringaNonNull(dt.Rows(j), "DeviceName"))
                ElseIf CInt(dt.Rows(j)("ChildrenCount")) < 0 And CBool(dt.Rows(j)("Main")) Then
                    If CBool(dt.Rows(j)("MultiDevice")) Then
                        Rigacombo.Items.Add(StringaNonNull(dt.Rows(j), "DeviceName").ToUpper)
                    Else
                        Rigacombo.Items.Add(StringaNonNull(dt.Rows(j), "DeviceName"))
                    End If
                End If

            Next
            ' Each row gets its own combo cell, so each row could hold its own item list, although
            ' every row is built from the same table.
            MappaDevice.Rows(MappaDevice.Rows.Count - 1).Cells(1) = Rigacombo

            ' An existing device file gives an upper-case name on the default colour. A missing
            ' file gives a lower-case name on orange, so the case of column 0 shows whether the
            ' file was found.
            If System.IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(MainMenuStartup.DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DDBfilename))) Then
                MappaDevice.Rows(MappaDevice.Rows.Count - 1).Cells(0).Value = UCase(DDBfilename)
                MappaDevice.Rows(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = MappaDevice.DefaultCellStyle.BackColor
            Else
                MappaDevice.Rows(MappaDevice.Rows.Count - 1).Cells(0).Value = LCase(DDBfilename)
                MappaDevice.Rows(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = System.Drawing.Color.Orange
            End If
            ' Starts on "_NOCHANGE", then takes the first item equal to the current name ignoring
            ' case. The selected text keeps the item's case, which RefreshRowColors then compares
            ' against column 0.
            Rigacombo.Value = Rigacombo.Items(0).ToString
            Dim k As Integer
            For k = 0 To Rigacombo.Items.Count - 1
                If UCase(Rigacombo.Items(k).ToString) = UCase(DDBfilename) Then
                    Rigacombo.Value = Rigacombo.Items(k).ToString
                    Exit For
                End If
            Next
        Next
        ' Header colours are set only after every row and its selection exist.
        RefreshRowColors()
    End Sub

    ''' <summary>
    ''' Colours each row header by comparing column 1 with column 0. Red means a different name
    ''' ignoring case. Grey means the same letters in different case (String.Equals with Ordinal is
    ''' not affected by Option Compare Text). The grid colour means they are identical. For example,
    ''' with column 0 "MOTOR": "_NOCHANGE" gives red, "Motor" gives grey and "MOTOR" gives the grid
    ''' colour.
    ''' </summary>
    Public Sub RefreshRowColors()

        For Riga As Integer = 0 To MappaDevice.Rows.Count - 1
            If UCase(CStr(MappaDevice.Rows(Riga).Cells(1).Value)) <> UCase(CStr(MappaDevice.Rows(Riga).Cells(0).Value)) Then
                MappaDevice.Rows(Riga).HeaderCell.Style.BackColor = Color.Red
            ElseIf Not String.Equals(CStr(MappaDevice.Rows(Riga).Cells(1).Value), CStr(MappaDevice.Rows(Riga).Cells(0).Value), StringComparison.Ordinal) Then
                MappaDevice.Rows(Riga).HeaderCell.Style.BackColor = GetNETColorFromInt(RGB(200, 200, 200))
            Else
                MappaDevice.Rows(Riga).HeaderCell.Style.BackColor = MappaDevice.BackColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies all changes, then closes the form; the changes are not undone if the form is
    ''' reopened.
    ''' </summary>
    Private Sub ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkBtn.Click

        ApplyDeviceChanges()

        Me.Close()

    End Sub
    Public Sub ApplyDeviceChanges()
        ' legge la DDB e per ogni device controlla l'assegnamento
        MainMenuStartup.ServerNodes(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()
        ' v holds one CAN id per grid row, and vLetto marks which rows read their chosen device
        ' successfully. The WDB pass reads both by row index, so they must stay the same size as
        ' the grid.
        Dim v(MappaDevice.Rows.Count - 1) As Integer
        Dim vLetto(MappaDevice.Rows.Count - 1) As Boolean
        Dim Riga As Integer

        Riga = 0


        ' First pass: resolve each row's chosen column-1 value to a device file and read it. Rows
        ' whose file is missing or unreadable keep v = 0 and vLetto = False.
        While Riga < (MappaDevice.Rows.Count)
            Dim qFilename As String = CStr(MappaDevice.Rows(Riga).Cells(1).Value)
            Dim FileName As String = MainMenuStartup.DevicesXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(qFilename)
            If System.IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(FileName)) Then
                Dim RS As New DataSet
                Dim OverallData As Boolean
                Dim EventData As Boolean
                Dim DLData As Boolean
                Dim DatiDLDevice As Boolean
                Dim DevID As String
                DevID = ""
                OverallData = False
                EventData = False
                DLData = False
                DatiDLDevice = False
                ' Only a True result matters here; the many flag variables exist only to receive
                ' the outputs of this call.
                If MainMenuStartup.DevicesXmlStore.MyRead_DEVICE_MACRO(MainMenuStartup.DeviceManagementService, MainMenuStartup.Agent32Service, MainMenuStartup.AlterDeviceMode, RS, _
                ECTDeviceFunctions.CleanMultiDeviceSuffix(FileName), Nothing, OverallData, EventData, DevID, False, DatiDLDevice, DLData, False, True) = True Then
                    Dim CurrentDeviceSelezionato As String = ""
                    Dim CurrentMainDeviceSelezionato As Boolean = False
                    ' Resolves which device is selected for this file. Its name then picks the
                    ' DevIDVAR entry whose CAN id is stored for the row.
                    DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.Agent32Service, MainMenuStartup.DevicesXmlStore, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.RecentFiles, False, CurrentMainDeviceSelezionato, False, False, RS, DatiDLDevice, FileName, CurrentDeviceSelezionato)
                    v(Riga) = MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(CurrentDeviceSelezionato).AskBaseCANId_Application_IDEFI
                    vLetto(Riga) = True
                End If
                ' Disposed whether or not the read succeeded, but only when the file existed,
                ' because RS is created inside that branch.
                RS.Dispose()
            End If
            Riga += 1
        End While


        ' Second pass: rewrites WDB and CDB files from PasswordArray, choosing by the fourth split
        ' output upper-cased as the extension.
        For i = 0 To PasswordArray.Count - 1

            Dim AFileName As String = PasswordArray(i)
            Dim DriveLetter As String = ""
            Dim FilePath As String = ""
            Dim ExtentioN As String = ""

            Split_FileName_Into_Parts(AFileName, DriveLetter, FilePath, ExtentioN)
            ExtentioN = ExtentioN.ToUpper
            Select Case ExtentioN
                Case "WDB"
                    If System.IO.File.Exists(AFileName) Then
                        Dim MyDB As New EFITBaseNET
                        Dim ErrorCode As Boolean

                        ' Only a successful open reaches the record loop and the Dispose call
                        ' below.
                        If ELVENODbOpen(MyDB, AFileName, ErrorCode, "", False, False) = True Then
                            'here to work
                            Dim iii As Integer
                            Dim pp As Integer
                            ' Records are addressed 1 to count by setting the pointer before each
                            ' field access.
                            MyDB.ELVENODtbSetActiveTable("WinCfg")
                            iii = MyDB.ELVENODtbTableRecordsCount
                            For pp = 1 To iii
                                MyDB.ELVENODtbTableRecordsPointerOut = pp

                                ' Despite its name, this holds the whole DBName value upper-cased,
                                ' and it becomes the new value written back.
                                Dim dbDriveLetter = UCase(CType(MyDB.ELVENODtbTableRecordSet("DBName"), String))
                                Dim DbDDBfilepath = ""
                                Dim DbDDBfilename = ""
                                Dim DbDDBfiletype = ""

                                Split_FileName_Into_Parts(dbDriveLetter, DbDDBfilepath, DbDDBfilename, DbDDBfiletype)
                                DbDDBfilename = UCase(DbDDBfilename)

                                ' Records with an empty DBName are skipped entirely.
                                If dbDriveLetter <> "" Then
                                    Dim j As Integer
                                    For j = 0 To MappaDevice.Rows.Count - 1
                                        ' Column 0 is trimmed and upper-cased before matching
                                        ' against the record's file name part. Only the first
                                        ' matching row is used, because of the Exit For below.
                                        If UCase(Trim(CStr(MappaDevice.Rows(j).Cells(0).Value))) = DbDDBfilename Then
                                            ' Test to see if this text is same as original
                                            If DbDDBfilename <> "" Then
                                                ' A "_NOCHANGE" row leaves the upper-cased path as
                                                ' is.
                                                If CStr(MappaDevice.Rows(j).Cells(1).Value).ToUpper <> "_NOCHANGE" Then
                                                    ' Replace compares binary by default, which is why
                                                    ' both sides are upper case here. The chosen name
                                                    ' keeps the combo's case and replaces only the file
                                                    ' name part, e.g. "C:\OLD\OLD.DDB" with "New" gives
                                                    ' "C:\OLD\New.DDB".
                                                    dbDriveLetter = ReplaceFileNamePart(UCase(dbDriveLetter), DbDDBfilename, CStr(MappaDevice.Rows(j).Cells(1).Value))
                                                End If
                                            Else
                                                ' qui dovrò cercare il codice

                                                If CStr(MappaDevice.Rows(j).Cells(1).Value) <> "" Then
                                                    If CStr(MappaDevice.Rows(j).Cells(1).Value).ToUpper <> "_NOCHANGE" Then
                                                        ' When the file name part is empty, the chosen name
                                                        ' is inserted before a bare extension. For example,
                                                        ' "C:\X\.DDB" with "Motor" gives "C:\X\Motor.DDB".
                                                        ' Every occurrence is replaced, in binary compare,
                                                        ' on the upper-cased text.
                                                        dbDriveLetter = Replace(UCase(dbDriveLetter), "\" & ".DEV", "\" & CStr(MappaDevice.Rows(j).Cells(1).Value) & ".DEV")
                                                        dbDriveLetter = Replace(UCase(dbDriveLetter), "\" & ".DDB", "\" & CStr(MappaDevice.Rows(j).Cells(1).Value) & ".DDB")
                                                    End If
                                                End If
                                            End If


                                            ' Writes only when the stored value is non-empty and
                                            ' differs from the new text ignoring case. A _NOCHANGE
                                            ' row only upper-cases the text, so it never writes.
                                            ' CanAdr takes v(j); nothing is written when the chosen
                                            ' device's file was missing or could not be read.
                                            If CType(MyDB.ELVENODtbTableRecordSet("DBName"), String) <> "" And CType(MyDB.ELVENODtbTableRecordSet("DBName"), String) <> dbDriveLetter And vLetto(j) Then
                                                MyDB.ELVENODtbTableRecordSet("DBName") = dbDriveLetter
                                                MyDB.ELVENODtbTableRecordSet("CanAdr") = v(j)
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next

                            MyDB.Dispose()
                        End If

                    End If
                ' Same matching and replacing as the WDB pass, but on table WinCfgInfo and field
                ' Device. No CanAdr is written.
                Case "CDB"
                    If System.IO.File.Exists(AFileName) Then
                        Dim MyDB As New EFITBaseNET
                        Dim ErrorCode As Boolean

                        If ELVENODbOpen(MyDB, AFileName, ErrorCode, "", False, False) = True Then
                            'here to work
                            Dim iii As Integer
                            Dim pp As Integer
                            MyDB.ELVENODtbSetActiveTable("WinCfgInfo")
                            iii = MyDB.ELVENODtbTableRecordsCount
                            For pp = 1 To iii
                                MyDB.ELVENODtbTableRecordsPointerOut = pp

                                Dim dbDriveLetter = UCase(CType(MyDB.ELVENODtbTableRecordSet("Device"), String))
                                Dim DbDDBfilepath = ""
                                Dim DbDDBfilename = ""
                                Dim DbDDBfiletype = ""

                                Split_FileName_Into_Parts(dbDriveLetter, DbDDBfilepath, DbDDBfilename, DbDDBfiletype)
                                DbDDBfilename = UCase(DbDDBfilename)

                                If dbDriveLetter <> "" Then
                                    Dim j As Integer
                                    For j = 0 To MappaDevice.Rows.Count - 1
                                        If UCase(Trim(CStr(MappaDevice.Rows(j).Cells(0).Value))) = DbDDBfilename Then
                                            ' Test to see if this text is same as original
                                            If DbDDBfilename <> "" Then
                                                If CStr(MappaDevice.Rows(j).Cells(1).Value).ToUpper <> "_NOCHANGE" Then
                                                    ' Same rule as the WDB pass: a binary Replace on
                                                    ' upper-case text, in the file name part only.
                                                    dbDriveLetter = ReplaceFileNamePart(UCase(dbDriveLetter), DbDDBfilename, CStr(MappaDevice.Rows(j).Cells(1).Value))
                                                End If
                                            Else
                                                ' qui dovrò cercare il codice

                                                If CStr(MappaDevice.Rows(j).Cells(1).Value) <> "" Then
                                                    If CStr(MappaDevice.Rows(j).Cells(1).Value).ToUpper <> "_NOCHANGE" Then
                                                        dbDriveLetter = Replace(UCase(dbDriveLetter), "\" & ".DEV", "\" & CStr(MappaDevice.Rows(j).Cells(1).Value) & ".DEV")
                                                        dbDriveLetter = Replace(UCase(dbDriveLetter), "\" & ".DDB", "\" & CStr(MappaDevice.Rows(j).Cells(1).Value) & ".DDB")
                                                    End If
                                                End If
                                            End If


                                            ' Unlike the WDB pass, this does not check vLetto, so
                                            ' a new name is written even when the chosen device
                                            ' could not be read. The <> check ignores case.
                                            If CType(MyDB.ELVENODtbTableRecordSet("Device"), String) <> "" And CType(MyDB.ELVENODtbTableRecordSet("Device"), String) <> dbDriveLetter Then
                                                MyDB.ELVENODtbTableRecordSet("Device") = dbDriveLetter
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next

                            MyDB.Dispose()
                        End If

                    End If
                ' Other extensions are left for the DDBX pass below or ignored.
                Case Else


            End Select


        Next

        ' Third pass: DDBX files are XML DataSets whose DeviceName values are renamed directly.
        For i = 0 To PasswordArray.Count - 1

            Dim AFileName As String = PasswordArray(i)
            Dim DriveLetter As String = ""
            Dim FilePath As String = ""
            Dim ExtentioN As String = ""

            Split_FileName_Into_Parts(AFileName, DriveLetter, FilePath, ExtentioN)
            ExtentioN = ExtentioN.ToUpper
            ' qui entro con tutti i file ddb del db utente, potrebbero essere anche .DDBX, quindi...
            If ExtentioN.Length > 3 Then
                ' Passes only when the extension is exactly three characters followed by "X". For
                ' example, "DDBX" gives Substring(3) = "X", while "DDBXY" and "DDB" are skipped.
                If ExtentioN.Substring(3) = "X" Then
                    ' Any exception for this file skips the rest of the file without writing it and
                    ' is shown to the user; a null DeviceName counts as empty. The loop then moves
                    ' on to the next file.
                    Try
                        Dim Changed As Boolean = False

                        Dim maintable As New DataSet
                        ' The schema is read with the data, so column types survive the WriteXml
                        ' below.
                        maintable.ReadXml(AFileName, XmlReadMode.ReadSchema)


                        'aggiornamento ddb
                        Dim j As Integer
                        Dim devicename As String
                        ' Every table with a DeviceName column is scanned, and tables without one
                        ' are skipped.
                        For j = 0 To maintable.Tables.Count - 1 ' finchè non esaurisco tutte le tabelle

                            If maintable.Tables(j).Columns.Contains("DeviceName") Then
                                ' buttafuori se manca questo campo, è una tabella di servizio
                                If maintable.Tables(j).Rows.Count > 0 Then
                                    Dim h As Integer
                                    For h = 0 To maintable.Tables(j).Rows.Count - 1
                                        devicename = StringaNonNull(maintable.Tables(j).Rows(h), "DeviceName")
                                        If devicename <> "" Then
                                            Dim k As Integer
                                            For k = 0 To MappaDevice.Rows.Count - 1
                                                ' devicename is neither trimmed nor upper-cased, but
                                                ' Option Compare Text still makes this match ignore
                                                ' case.
                                                If UCase(Trim(CStr(MappaDevice.Rows(k).Cells(0).Value))) = devicename Then
                                                    '---------------------------- ok, qui devo fare il replace
                                                    ' Test to see if this text is same as original
                                                    If devicename <> "" Then
                                                        ' Because <> ignores case here, a choice that
                                                        ' differs only in case does not rename the row and
                                                        ' does not set Changed.
                                                        If CStr(MappaDevice.Rows(k).Cells(1).Value).ToUpper <> "_NOCHANGE" AndAlso
                                                        CStr(maintable.Tables(j).Rows(h)("DeviceName")) <> CStr(MappaDevice.Rows(k).Cells(1).Value) Then
                                                            maintable.Tables(j).Rows(h)("DeviceName") = CStr(MappaDevice.Rows(k).Cells(1).Value)
                                                            Changed = True
                                                        End If
                                                    End If
                                                    '--------------------------- 
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        'only ddbx

                        Dim ChangedTime2 As String = System.IO.Path.ChangeExtension(AFileName, ".WDB")

                        ' A sibling .WDB newer than this file also forces a rewrite, even when no
                        ' name changed. For example, "C:\U\A.DDBX" is checked against
                        ' "C:\U\A.WDB".
                        If System.IO.File.Exists(ChangedTime2) Then
                            If Changed = False Then
                                If FileDateTime(ChangedTime2) > FileDateTime(AFileName) Then
                                    Changed = True
                                End If
                            End If
                        End If
                        'only ddbx

                        Dim ChangedTime As String = System.IO.Path.ChangeExtension(AFileName, ".CDB")
                        ' The same newer-file rule applies to the sibling .CDB.
                        If System.IO.File.Exists(ChangedTime) Then
                            If Changed = False Then
                                If FileDateTime(ChangedTime) > FileDateTime(AFileName) Then
                                    Changed = True
                                End If
                            End If
                        End If
                        If Changed Then
                            ' Overwrites the same file, keeping the schema, only when something
                            ' changed or a sibling is newer.
                            maintable.WriteXml(AFileName, XmlWriteMode.WriteSchema)
                        End If
                        maintable = Nothing
                    Catch ex As Exception
                        ' The message names the failing file; the loop then carries on with the
                        ' next entry.
                        MsgBox(AFileName & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                    End Try
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Replaces only the first occurrence of NomeVecchio, and only after the last "\" or "/", so
    ''' folder names that match are kept. For example, "A/OLDOLD.DEV" with "OLD" to "New" gives
    ''' "A/NewOLD.DEV". With no separator, LastIndexOfAny returns -1 and Inizio becomes 0, so the
    ''' whole string is searched.
    ''' </summary>
    Private Function ReplaceFileNamePart(ByVal Percorso As String, ByVal NomeVecchio As String, ByVal NomeNuovo As String) As String
        Dim Inizio As Integer = Percorso.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1
        Return Percorso.Substring(0, Inizio) & Replace(Percorso.Substring(Inizio), NomeVecchio, NomeNuovo, 1, 1)
    End Function

    Private Sub MappaDevice_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragDrop
        Dim e1 As Point = Me.PointToClient(New Point(e.X, e.Y))
        ' Converts the drop point to form coordinates, then subtracts the grid's top, its header
        ' height and 4 pixels, giving an offset measured from the first displayed row.
        Dim y As Integer = e1.Y - (MappaDevice.ColumnHeadersHeight) - MappaDevice.Top - 4
        ' An empty grid has no row 0 to take a height from, so the drop is ignored.
        If MappaDevice.Rows.Count = 0 Then Exit Sub
        ' The row is the vertical offset below the header divided by the height of row 0, so all
        ' rows are assumed to be the same height. For example, an offset of 57 with a height of 22
        ' gives row 2 past the first displayed row. Drops outside the rows are ignored.
        Dim ROW As Integer = CInt(Fix(y / MappaDevice.Rows(0).Height)) + Math.Max(0, MappaDevice.FirstDisplayedScrollingRowIndex)
        If ROW < 0 OrElse ROW >= MappaDevice.Rows.Count Then Exit Sub
        ' DragEnter only allows text, so text data is expected to be present here.
        Dim Testo As String = e.Data.GetData(DataFormats.Text).ToString()
        Dim Cella As DataGridViewComboBoxCell = TryCast(MappaDevice.Rows(ROW).Cells(1), DataGridViewComboBoxCell)
        ' A combo cell takes the text only when it is exactly one of its items, using
        ' case-sensitive object equality. A non-combo cell takes any text. Row header colours are
        ' not recalculated here.
        If Cella Is Nothing OrElse Cella.Items.Contains(Testo) Then MappaDevice.Rows(ROW).Cells(1).Value = Testo
    End Sub
    Private Sub MappaDevice_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragEnter
        ' Only text data can be dropped, and it becomes the column-1 value as is when it is one of
        ' that cell's items.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            ' Copy is the only effect offered, and any other data shows the no-drop cursor.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub MappaDevice_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub MappaDevice_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MappaDevice.CellContentClick

    End Sub

End Class
End Namespace
