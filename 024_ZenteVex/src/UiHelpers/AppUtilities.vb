' Shared helpers for the desktop UI. They strip captions, format elapsed seconds, compare two
' files byte by byte and log the result, and manage check and selection state in grids and checked
' lists. Message and input boxes go through shared dialog routines, with a module-wide startup
' flag switched on around each call. The lazily filled folder tree works as a chain: AddDriveRows
' adds drive rows marked unresolved, OnGridBeforeExpand calls AddFolderRows the first time such a
' row expands, and SelectGridPath walks a path by expanding each level before searching its
' children.
Imports System.IO
Imports System.Security.Cryptography
Imports LandaVik.StringModule
Imports GallaNor.MathModule
Imports IxneLor.FormAndControlModule
Imports AppSession
Imports ShellIcons

Namespace UiHelpers
Module AppUtilities

    ''' <summary>
    ''' Cuts the caption at the first "(" only when that bracket is not the last character and a ")"
    ''' follows it; everything from "(" onward is dropped, so "Disk (C:) old" becomes "Disk".
    ''' Without a match the text is left exactly as it was, untrimmed.
    ''' </summary>
    Public Sub StripTrailingParenthetical(ByRef target As Control)
        With target
            Dim caption As String = Trim(.Text)
            Dim openPos As Integer = InStr(caption, "(")
            If openPos > 0 And openPos < Len(caption) Then
                Dim closePos As Integer = InStr(openPos + 1, caption, ")")
                If closePos > 0 Then
                    caption = Trim(Left(caption, openPos - 1))
                    .Text = caption
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The result is whatever value holds after SostituisciStringa returns, so turning double
    ''' backslashes into single ones shows up only if that call changes its argument.
    ''' </summary>
    Public Function UnescapeBackslashes(ByVal value As String) As String
        Call SostituisciStringa(value, "\\", "\")
        UnescapeBackslashes = value
    End Function

    ''' <summary>
    ''' Splits the seconds by repeated modulo and division: 90061 gives 1 second, then 1501 minutes
    ''' giving 1 minute, then 25 hours giving 1 hour and 1 day. The day count and a space lead the
    ''' text only when it is above zero, followed by hours, minutes and seconds joined with dots.
    ''' </summary>
    Function FormatElapsedTime(ByVal totalSeconds As Double) As String
        Dim result As String
        Dim lngSeconds As Short
        Dim lngMinutes As Short
        Dim lngHours As Short
        Dim lngDays As Integer
        Dim strDHHMM As String = ""
        Dim rimando As Double = totalSeconds
        ' Only the seconds are floored; a fractional remainder stays in rimando through the next
        ' divisions.
        lngSeconds = CShort(Math.Floor(rimando Mod 60))
        rimando = (rimando - lngSeconds) / 60
        lngMinutes = CShort(rimando Mod 60)
        rimando = (rimando - lngMinutes) / 60
        lngHours = CShort(rimando Mod 24)
        lngDays = CInt((rimando - lngHours) / 24)
        If lngDays > 0 Then
            strDHHMM = Trim(Str(lngDays)) & " "
        End If
        strDHHMM = strDHHMM & VB6_Formatxx(lngHours, "00") & "." & VB6_Formatxx(lngMinutes, "00") & "." & VB6_Formatxx(lngSeconds, "00")
        result = strDHHMM
        FormatElapsedTime = result
    End Function

    ''' <summary>
    ''' Returns False when the lengths differ or any byte in the common length differs. In every
    ''' case it appends a report to DIFFERENCES.TXT in the first file's folder.
    ''' </summary>
    Public Function CompareFilesAndLogDifferences(ByVal offset As ULong, ByVal File1 As String, ByVal File2 As String) As Boolean
        Dim Flag As Boolean
        Dim I As Integer
        Dim FileNum1 As Integer
        Dim FileNum2 As Integer
        Dim byte1 As Byte
        Dim byte2 As Byte
        Dim Differences As Integer
        Dim lngLenFile1 As Long
        Dim lngLenFile2 As Long
        Flag = True
        Differences = 0
        lngLenFile1 = FileLen(File1)
        lngLenFile2 = FileLen(File2)
        If lngLenFile2 <> lngLenFile1 Then Flag = False
        ' Fa swap se il primo file e' piu corto
        If lngLenFile1 < lngLenFile2 Then
            Swap(lngLenFile2, lngLenFile1)
        End If
        Dim idx As Integer
        idx = CInt(lngLenFile2 / 100)
        ' FreeFile is called just before each FileOpen, so the two files get distinct numbers.
        FileNum1 = FreeFile()
        FileOpen(FileNum1, File1, OpenMode.Binary)
        FileNum2 = FreeFile()
        FileOpen(FileNum2, File2, OpenMode.Binary)
        For I = 1 To CInt(lngLenFile2)
            FileGet(FileNum1, byte1, I)
            FileGet(FileNum2, byte2, I)
            ' offset only shifts the position tested by the range check below; it does not change
            ' which bytes are read.
            Dim valori As Int64 = CULng(offset + I - 1) - &H5F80L
            If 0 And (valori >= 0 And valori < 64) Then
            Else
                If byte1 <> byte2 Then Differences += 1
            End If
        Next I
        FileClose(FileNum2)
        FileClose(FileNum1)
        If Differences > 0 Then Flag = False
        Dim FileDiff As Integer
        FileDiff = FreeFile()
        ' The report is opened in append mode, so each comparison adds a block after earlier ones
        ' rather than replacing them.
        FileOpen(FileDiff, Path.GetDirectoryName(File1) & "\DIFFERENCES.TXT", OpenMode.Append)
        PrintLine(FileDiff, " ")
        PrintLine(FileDiff, "Date: " & VB6_Formatxx(Today, "dddd, MMM dd yyyy"))
        PrintLine(FileDiff, "Time: " & VB6_Formatxx(TimeOfDay, "HH:mm:ss") & " AMPM")
        PrintLine(FileDiff, "Length of file: " & File1 & " =" & Str(FileLen(File1)))
        PrintLine(FileDiff, "Length of file: " & File2 & " =" & Str(FileLen(File2)))
        PrintLine(FileDiff, "Differences: " & Str(Differences))
        FileClose(FileDiff)
        CompareFilesAndLogDifferences = Flag
    End Function

    ''' <summary>
    ''' True when the two values are at most 1 apart in either direction, for example 5 and 6 or 6
    ''' and 5; 5 and 7 give False.
    ''' </summary>
    Public Function IsWithinOne(ByVal value1 As Short, ByVal value2 As Short) As Boolean
        Dim rimando As Boolean
        If Math.Abs(CShort(value2 - value1)) <= 1 Then
            rimando = True
        Else
            rimando = False
        End If
        IsWithinOne = rimando
    End Function

    ''' <summary>
    ''' The dialog is shown modally over the main MDI form, and its Color is returned without
    ''' checking which button closed it.
    ''' </summary>
    Public Function ShowColorPicker(ByRef dialog As ColorDialog, ByRef initialColor As Color) As Color
        With dialog
            .Color = initialColor
            .ShowDialog(My.Forms.frmMDI)
            ShowColorPicker = .Color
        End With
    End Function

    Public Sub WriteLineToFile(ByVal fileNumber As Integer, ByVal text As String)
        PrintLine(fileNumber, text)
    End Sub

    ''' <summary>
    ''' Negative indexes are ignored, and any exception from setting the first displayed row is
    ''' swallowed, so the call can silently leave the scroll position unchanged.
    ''' </summary>
    Public Sub ScrollToRowIndex(ByRef grid As DataGridView, ByVal rowIndex As Integer)
        If rowIndex >= 0 Then
            Try
                grid.FirstDisplayedScrollingRowIndex = rowIndex
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Compares the cell text with the search text after uppercasing both. The loop does not stop
    ''' at a match, so the last matching row wins both the scroll and foundIndex. foundIndex is left
    ''' untouched when nothing matches.
    ''' </summary>
    Public Sub ScrollToMatchingRow(ByRef grid As DataGridView, ByVal searchText As String, ByVal columnIndex As Integer, ByRef foundIndex As Integer)
        Dim row As DataGridViewRow
        For Each row In grid.Rows
            If UCase(CStr(row.Cells(columnIndex).Value)) = searchText.ToUpper Then
                Try
                    grid.FirstDisplayedScrollingRowIndex = row.Index
                Catch
                End Try
                foundIndex = row.Index
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike ScrollToMatchingRow, this stops at the first case-insensitive match and does not
    ''' scroll. Blank or whitespace-only search text returns False without scanning.
    ''' </summary>
    Public Function TryFindRowByText(ByRef grid As DataGridView, ByVal searchText As String, ByVal columnIndex As Integer, ByRef foundIndex As Integer) As Boolean
        Dim rimando As Boolean
        If searchText.Trim = "" Then
            rimando = False
        Else
            Dim row As DataGridViewRow
            For Each row In grid.Rows
                If UCase(CStr(row.Cells(columnIndex).Value)) = searchText.ToUpper Then
                    foundIndex = row.Index
                    Return True
                End If
            Next
            rimando = False
        End If
        TryFindRowByText = rimando
    End Function

    ''' <summary>
    ''' Makes the selected item the only checked one, or the first item when none is selected.
    ''' Returns the checked index, or -1 for an empty list without touching it.
    ''' </summary>
    Public Function CheckOnlySelectedItem(ByVal list As CheckedListBox) As Integer
        Dim result As Integer
        Dim selected As Integer
        If list.Items.Count = 0 Then
            result = -1
        Else
            selected = list.SelectedIndex
            If selected = -1 Then
                selected = 0
            End If
            ' The list is disabled while every item is cleared and one is rechecked, then enabled
            ' again.
            list.Enabled = False
            For I As Integer = 0 To list.Items.Count - 1
                list.SetItemChecked(I, False)
            Next
            list.SetItemChecked(selected, True)
            list.Enabled = True
            result = selected
        End If
        CheckOnlySelectedItem = result
    End Function

    ''' <summary>
    ''' Reduces the checks to one and returns its index, or -1 for an empty list. With nothing
    ''' checked, item 0 is checked. Otherwise the selected item is kept if it is checked, else the
    ''' first entry of CheckedIndices.
    ''' </summary>
    Public Function KeepSingleCheckedItem(ByVal list As CheckedListBox) As Integer
        Dim result As Integer
        Dim kept As Integer
        If list.Items.Count = 0 Then
            result = -1
        Else
            list.Enabled = False
            If list.CheckedItems.Count = 0 Then
                list.SetItemChecked(0, True)
                kept = 0
            Else
                kept = list.CheckedIndices(0)
                For Each I As Integer In list.CheckedIndices
                    If I = list.SelectedIndex Then
                        kept = I
                        Exit For
                    End If
                Next
            End If
            ' Unchecks every checked index except the kept one, so exactly one item stays checked.
            For Each I As Integer In list.CheckedIndices
                If I <> kept Then list.SetItemChecked(I, False)
            Next
            list.Enabled = True
            result = kept
        End If
        KeepSingleCheckedItem = result
    End Function


    ''' <summary>
    ''' In offline mode an OK-only message is not shown at all and Ok is returned at once. Any other
    ''' style is shown even offline.
    ''' </summary>
    Public Function ShowMessageBox(ByVal owner As Form, ByVal message As String, Optional ByVal style As MsgBoxStyle = vbOKOnly, Optional ByVal title As String = "") As MsgBoxResult
        Dim rimando As MsgBoxResult
        If DeviceSetupModule.IsOfflineMode AndAlso style = vbOKOnly Then
            rimando = MsgBoxResult.Ok
        Else
            ' IsStartupComplete is forced to True only for the length of the dialog call, then set
            ' back to its earlier value.
            Dim previous As Boolean = DeviceSetupModule.IsStartupComplete
            DeviceSetupModule.IsStartupComplete = True
            Dim icon As MessageBoxIcon = MessageBoxIcon.None
            rimando = Gestione_MsgBox(owner, title, message, style, icon)
            DeviceSetupModule.IsStartupComplete = previous
        End If
        ShowMessageBox = rimando
    End Function

    ''' <summary>
    ''' The text is looked up through the two DataSets by key and number. The dialog is always owned
    ''' by the main MDI form with the application title; owner does not take part.
    ''' </summary>
    Public Function ShowDataMessageBox(ByVal owner As Control, ByVal messages As DataSet, ByVal texts As DataSet, ByVal key As String, ByVal style As MsgBoxStyle, ByVal number As Short, Optional ByVal args As String() = Nothing) As MsgBoxResult
        Dim rimando As MsgBoxResult
        If DeviceSetupModule.IsOfflineMode AndAlso style = vbOKOnly Then
            rimando = MsgBoxResult.Ok
        Else
            Dim previous As Boolean = DeviceSetupModule.IsStartupComplete
            DeviceSetupModule.IsStartupComplete = True
            rimando = Gestione_MsgBox(My.Forms.frmMDI, My.Application.Info.Title, messages, texts, key, style, number, args)
            DeviceSetupModule.IsStartupComplete = previous
        End If
        ShowDataMessageBox = rimando
    End Function

    ''' <summary>
    ''' Offline, no prompt appears and defaultValue comes back as given. Otherwise the answer is
    ''' trimmed of surrounding spaces, and cancelled is passed through by reference to the shared
    ''' input routine.
    ''' </summary>
    Public Function ShowDataInputBox(ByVal owner As Control, ByVal messages As DataSet, ByVal texts As DataSet, ByVal key As String, ByVal number As Short, ByVal args() As String, ByVal defaultValue As String, ByVal mask As String, Optional ByRef cancelled As Boolean = Nothing, Optional ByVal isPassword As Boolean = False) As String
        Dim rimando As String
        If DeviceSetupModule.IsOfflineMode Then
            rimando = defaultValue
        Else
            Dim previous As Boolean = DeviceSetupModule.IsStartupComplete
            DeviceSetupModule.IsStartupComplete = True
            Dim answer As String
            answer = Trim(Gestione_InputBox(My.Forms.frmMDI, My.Application.Info.Title, messages, texts, key, number, args, defaultValue, mask, cancelled, isPassword))
            DeviceSetupModule.IsStartupComplete = previous
            rimando = answer
        End If
        ShowDataInputBox = rimando
    End Function

    ''' <summary>
    ''' Depth-first search in row order: each row is tested before its children, and the first
    ''' active row's Tag is returned. An empty string doubles as "not found", so an active row with
    ''' an empty Tag lets the search carry on.
    ''' </summary>
    Public Function FindActiveRowTag(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl) As String
        Dim activeRow As DevComponents.DotNetBar.SuperGrid.GridRow
        For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In grid.PrimaryGrid.Rows
            If Not row Is Nothing Then
                If row.IsActive Then
                    activeRow = CType(row, DevComponents.DotNetBar.SuperGrid.GridRow)
                    FindActiveRowTag = CStr(activeRow.Tag)
                    Exit Function
                Else
                    Dim found As String = FindRowTagRecursive(row)
                    If found <> "" Then
                        FindActiveRowTag = found
                        Exit Function
                    End If
                End If
            End If
        Next
        FindActiveRowTag = ""
    End Function

    ''' <summary>
    ''' The same search as FindActiveRowTag, started from a row's children instead of the grid's top
    ''' level.
    ''' </summary>
    Public Function FindRowTagRecursive(ByVal parent As DevComponents.DotNetBar.SuperGrid.GridRow) As String
        Dim activeRow As DevComponents.DotNetBar.SuperGrid.GridRow
        For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In parent.Rows
            If Not row Is Nothing Then
                If row.IsActive Then
                    activeRow = CType(row, DevComponents.DotNetBar.SuperGrid.GridRow)
                    FindRowTagRecursive = CStr(activeRow.Tag)
                    Exit Function
                Else
                    Dim found As String = FindRowTagRecursive(row)
                    If found <> "" Then
                        FindRowTagRecursive = found
                        Exit Function
                    End If
                End If
            End If
        Next
        FindRowTagRecursive = ""
    End Function

    ''' <summary>
    ''' Adds one row per drive to the top level of the grid. Fixed drives are always listed; network
    ''' and removable drives only when their detection setting is 1. And binds tighter than Or,
    ''' which groups each drive type with its own setting.
    ''' </summary>
    Public Sub AddDriveRows(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        Dim panel As DevComponents.DotNetBar.SuperGrid.GridPanel

        panel = grid.PrimaryGrid
        Dim drives As System.IO.DriveInfo(), drive As System.IO.DriveInfo
        drives = System.IO.DriveInfo.GetDrives()

        For Each drive In drives
            If drive.DriveType = IO.DriveType.Fixed Or drive.DriveType = IO.DriveType.Network And DeviceSetupModule.NetworkDrivesDetection = 1 _
            Or drive.DriveType = IO.DriveType.Removable And DeviceSetupModule.RemovableDrivesDetection = 1 Then
                Dim available As Boolean = True
                ' A network drive is left out entirely when no network connection is available.
                If drive.DriveType = IO.DriveType.Network AndAlso Not System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then available = False
                If available Then
                    Dim row As New DevComponents.DotNetBar.SuperGrid.GridRow(drive.Name)
                    ' RowsUnresolved marks the drive as having children not yet loaded, and Tag
                    ' holds its root path. OnGridBeforeExpand reads both the first time the row
                    ' expands.
                    row.RowHeight = 0
                    row.RowsUnresolved = True
                    row.Tag = drive.RootDirectory.FullName
                    With row
                        .Cells(0).CellStyles.Default.Image = ShellIconHelper.GetFileIcon(drive.Name, True, False)
                    End With
                    panel.Rows.Add(row)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For the common application data folder, only the vendor folder is offered as a child, and
    ''' for that folder only the product folder. Any other folder lists its real subdirectories,
    ''' sorted by name.
    ''' </summary>
    Private Sub AddFolderRows(ByVal folderPath As String, ByVal container As DevComponents.DotNetBar.SuperGrid.GridContainer)
        ' Path.Combine with a single element returns that path, so this is the common application
        ' data folder itself.
        Dim commonDataPath As String = Path.Combine(New String() {Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)})
        Dim companyPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology")
        Dim productPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "BRISATIX")
        Dim folders() As String = New String() {}

        Select Case folderPath.ToUpper
            Case commonDataPath.ToUpper
                folders = New String() {companyPath}
            Case companyPath.ToUpper
                folders = New String() {productPath}
            Case Else
                Try
                    folders = Directory.GetDirectories(folderPath)
                Catch : End Try
                Try
                    If folders.Length > 1 Then Array.Sort(folders)
                Catch
                End Try
        End Select

        Try
            For Each folder As String In folders
                Dim info As New DirectoryInfo(folder)
                ' Hidden and system folders are skipped, except the special folders above, which
                ' are always shown.
                If (info.Attributes And (FileAttributes.Hidden Or FileAttributes.System)) = 0 _
                Or info.FullName.ToUpper = commonDataPath.ToUpper Or info.FullName.ToUpper = commonDataPath _
                Or info.FullName.ToUpper = companyPath.ToUpper Or info.FullName.ToUpper = productPath.ToUpper Then
                    Dim row As New DevComponents.DotNetBar.SuperGrid.GridRow(info.Name)
                    ' The height is the grid font height plus 6, so a 13-pixel font gives 19-pixel
                    ' rows.
                    row.RowHeight = container.SuperGrid.Font.Height + 6
                    ' Each new folder row is itself unresolved, so the tree loads one more level
                    ' each time a row is expanded.
                    row.RowsUnresolved = True
                    row.Tag = folder
                    With row
                        .Cells(0).CellStyles.Default.Image = ShellIconHelper.GetFileIcon(folder, False, False)
                    End With
                    container.Rows.Add(row)
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Loads a row's children on its first expansion only. The flag is cleared before loading, so
    ''' later expansions do not add the folders again.
    ''' </summary>
    Public Sub OnGridBeforeExpand(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs)
        If e.GridContainer.RowsUnresolved Then
            If e.ExpandSource <> DevComponents.DotNetBar.SuperGrid.ExpandSource.Cell Then
                e.GridContainer.RowsUnresolved = False
                AddFolderRows(CStr(e.GridContainer.Tag), e.GridContainer)
            Else
                ' An expand whose source is a cell is cancelled while the row is still unresolved,
                ' so it stays unloaded until expanded another way.
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only rows in the top level's selection are visited; each is unselected together with all its
    ''' descendants.
    ''' </summary>
    Public Sub ClearRowSelection(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In grid.PrimaryGrid.SelectedRows
            row.IsSelected = False
            ClearChildRowSelection(row)
        Next
    End Sub

    Public Sub ClearChildRowSelection(ByVal parent As DevComponents.DotNetBar.SuperGrid.GridRow)
        For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In parent.Rows
            If Not row Is Nothing Then
                row.IsSelected = False
                ClearChildRowSelection(row)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears any selection, then walks the tree one path part at a time and makes the last row
    ''' active, selected and visible. Returns False if the path is empty, has no drive letter or "/"
    ''' root, or any part has no matching row.
    ''' </summary>
    Public Function SelectGridPath(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal folderPath As String) As Boolean
        Dim ascShort As Integer
        ClearRowSelection(grid)
        If folderPath.Length = 0 Then
            Return False
        End If
        ascShort = ASCASCII(folderPath.Substring(0, 1).ToUpper)
        ' The path must start with a drive letter. For example "C:\Data" splits into "C:" and
        ' "Data".
        ' Under Mono a path rooted at "/" starts at the root drive row "/".
        If (ascShort < ASCASCII("A") Or ascShort > ASCASCII("Z")) And Not folderPath.StartsWith("/") Then
            Return False
        End If
        ' Forward slashes become backslashes and doubled backslashes collapse. "C:\Data\Logs"
        ' splits into "C:", "Data" and "Logs", while "/home/x" becomes "\home\x" and splits into
        ' an empty root part, "home" and "x".
        folderPath = Replace(folderPath, "/", "\")
        folderPath = Replace(folderPath, "\\", "\")

        Dim aascParts As String() = Split(folderPath, "\")

        Dim current As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing
        For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In grid.PrimaryGrid.Rows
            ' Drive row names lose their slashes before comparison, so "C:\" matches "C:" and a
            ' "/" root row matches the empty first part.
            If Replace(Replace(CStr(row.Cells(0).Value), "\", ""), "/", "").ToUpper = aascParts(0).ToUpper Then
                ' Each level is expanded before its children are searched, because unresolved rows
                ' only receive their children when an expand is handled.
                row.Expanded = True
                current = row
                Exit For
            End If
        Next
        If current Is Nothing Then
            Return False
        End If
        For I As Integer = 1 To aascParts.Length - 1
            ' Empty parts, such as the one left by a trailing backslash, are skipped rather than
            ' treated as a missing folder.
            If aascParts(I).Length = 0 Then Continue For
            Dim parentRow As DevComponents.DotNetBar.SuperGrid.GridRow = current
            current = Nothing
            For Each child As DevComponents.DotNetBar.SuperGrid.GridRow In CType(parentRow, DevComponents.DotNetBar.SuperGrid.GridContainer).Rows
                If Replace(CStr(child.Cells(0).Value), "\", "").ToUpper = aascParts(I).ToUpper Then
                    child.Expanded = True
                    current = child
                    Exit For
                End If
            Next
            If current Is Nothing Then
                Return False
            End If
        Next
        current.SetActive()
        current.IsSelected = True
        current.EnsureVisible()
        Return True
    End Function

    ''' <summary>
    ''' Acts on the row of the grid's active cell: Enter toggles its expansion, the plus keys expand
    ''' it and the minus keys collapse it.
    ''' </summary>
    Public Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                DirectCast(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl).ActiveCell.GridRow.Expanded = Not DirectCast(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl).ActiveCell.GridRow.Expanded
            Case Keys.Add, Keys.Oemplus
                DirectCast(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl).ActiveCell.GridRow.Expanded = True
            Case Keys.Subtract, Keys.OemMinus, Keys.KeyCode
                DirectCast(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl).ActiveCell.GridRow.Expanded = False
        End Select
    End Sub

    Public Sub RefreshGrid(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        grid.Refresh()
    End Sub

    ''' <summary>
    ''' Returns the MD5 digest as 32 uppercase hexadecimal characters, two per hash byte. If the
    ''' file cannot be opened or read, the exception is swallowed and an empty string is returned.
    ''' </summary>
    Public Function ComputeFileMd5(ByVal filePath As String) As String
        Dim oSb As New Text.StringBuilder()

        Try

            Using hasher As MD5 = MD5.Create()

                Using input As FileStream = File.OpenRead(filePath)

                    Dim hash As Byte() = hasher.ComputeHash(input)

                    For I As Integer = 0 To hash.Length - 1

                        oSb.Append(hash(I).ToString("X2"))

                    Next

                End Using

            End Using

        Catch ex As Exception

        End Try

        Return oSb.ToString()

    End Function

    ''' <summary>
    ''' A name ending in lowercase "menu" loses those four characters and gains "_page", so
    ''' "filemenu" becomes "file_page". Any other name, including "FileMenu", comes back unchanged.
    ''' </summary>
    Function ConvertMenuNameToPage(ByVal menuName As String) As String
        Dim rimando As String

        If menuName.EndsWith("menu") = True Then
            ' Modifica la stringa
            rimando = menuName.Substring(0, menuName.Length - 4)
            ' Somma le due stringhe
            rimando = rimando & "_page"
        Else
            rimando = menuName
        End If

        ConvertMenuNameToPage = rimando
    End Function


End Module
End Namespace
